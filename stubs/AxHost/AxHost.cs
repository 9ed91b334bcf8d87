// Stand-in for System.Windows.Forms.AxHost, the ActiveX container: Mono has no COM, and its AxHost
// throws as soon as the form that holds it is shown. This one is an invisible Control that creates
// the class of this assembly that carries the control's CLSID as its Guid.
namespace StandIn
{
    using System;
    using System.ComponentModel;
    using System.Linq;

    public class AxHost : System.Windows.Forms.Control, ISupportInitialize
    {
        private readonly Guid clsid;

        private object ocx;

        protected AxHost(string clsid)
        {
            this.clsid = new Guid(clsid);
            this.Visible = false;
        }

        public enum ActiveXInvokeKind
        {
            MethodInvoke
        }

        public System.Windows.Forms.AxHost.State OcxState { get; set; }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
            // The real AxHost creates the control through COM; this takes the first non-import
            // type here whose Guid is the CLSID, throwing if none.
            Type type = typeof(AxHost).Assembly.GetTypes().First(t => !t.IsImport && t.GUID == this.clsid);
            this.ocx = Activator.CreateInstance(type);
            this.AttachInterfaces();
            this.CreateSink();
        }

        public object GetOcx()
        {
            return this.ocx;
        }

        protected virtual void AttachInterfaces()
        {
        }

        protected virtual void CreateSink()
        {
        }

        protected virtual void DetachSink()
        {
        }

        protected static System.Drawing.Image GetPictureFromIPicture(object picture)
        {
            return picture == null ? null : System.Drawing.Image.FromHbitmap(new IntPtr(((stdole.Picture)picture).Handle));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.ocx != null)
            {
                this.DetachSink();
                (this.ocx as IDisposable)?.Dispose();
                this.ocx = null;
            }
            base.Dispose(disposing);
        }

        [AttributeUsage(AttributeTargets.Class)]
        public sealed class ClsidAttribute : Attribute
        {
            /// <summary>
            /// The real attribute keeps the CLSID as Value; this ignores it.
            /// </summary>
            public ClsidAttribute(string clsid)
            {
            }
        }

        public class ConnectionPointCookie
        {
            private readonly SysTray source;

            private readonly SysTrayCtl.__cSysTray sink;

            /// <summary>
            /// Only a SysTray source works here, unlike the real COM cookie.
            /// </summary>
            public ConnectionPointCookie(object source, object sink, Type eventInterface)
            {
                this.source = (SysTray)source;
                this.sink = (SysTrayCtl.__cSysTray)sink;
                this.source.Sinks.Add(this.sink);
            }

            public void Disconnect()
            {
                this.source.Sinks.Remove(this.sink);
            }
        }

        public class InvalidActiveXStateException : Exception
        {
            public InvalidActiveXStateException(string name, ActiveXInvokeKind kind)
                : base("The ActiveX control is not created: " + name)
            {
            }
        }
    }
}
