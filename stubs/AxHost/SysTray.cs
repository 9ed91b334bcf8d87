// Stand-in for the tray ActiveX control (CLSID 8A7477A5-9877-4C2E-9DDA-BE13E8DE9C46), which can't be
// had here: it shows Windows Forms' NotifyIcon while InTray, and calls MouseUp on each advised sink
// when that icon is clicked.
namespace StandIn
{
    using System.Collections.Generic;
    using System.Drawing;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    [Guid("8A7477A5-9877-4C2E-9DDA-BE13E8DE9C46")]
    public class SysTray : SysTrayCtl._cSysTray, System.IDisposable
    {
        internal readonly List<SysTrayCtl.__cSysTray> Sinks = new List<SysTrayCtl.__cSysTray>();

        private readonly NotifyIcon icon = new NotifyIcon { Icon = SystemIcons.Application };

        private stdole.StdPicture trayIcon;

        public SysTray()
        {
            this.icon.MouseUp += (sender, e) =>
            {
                // MouseButtons.Left, Right and Middle are 1, 2 and 4 shifted left by 20: VB's numbers.
                short button = (short)((int)e.Button >> 20);
                int id = 0;
                foreach (SysTrayCtl.__cSysTray sink in this.Sinks.ToArray())
                {
                    sink.MouseUp(ref button, ref id);
                }
            };
            // In the tray from the start: the design-time InTray in OcxState can't be read here.
            this.icon.Visible = true;
        }

        public stdole.StdPicture get_TrayIcon()
        {
            return this.trayIcon;
        }

        public void set_TrayIcon(ref stdole.StdPicture p0)
        {
            this.trayIcon = p0;
            this.icon.Icon = p0 == null ? SystemIcons.Application : Icon.FromHandle(new System.IntPtr(p0.Handle));
        }

        public string get_TrayTip()
        {
            return this.icon.Text;
        }

        public void set_TrayTip(ref string p0)
        {
            this.icon.Text = p0;
        }

        public bool get_InTray()
        {
            return this.icon.Visible;
        }

        public void set_InTray(ref bool p0)
        {
            this.icon.Visible = p0;
        }

        public void Dispose()
        {
            this.icon.Dispose();
        }
    }
}
