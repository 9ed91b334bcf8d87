/*
 * Hosts a COM tray control and exposes its properties and mouse events to .NET code.
 * AttachInterfaces casts the hosted object to _cSysTray and stores it in ocx, which the three
 * getters read. CreateSink then connects an AxcSysTrayEventMulticaster to ocx, so it needs ocx set
 * first. The sink turns each of the control's four mouse callbacks into an event object and passes
 * it to a Raise method, which fires the matching .NET event. After the handlers run, the sink
 * copies the event object's fields back into the callback's ref arguments.
 */
namespace AxSysTrayCtl
{
    
    
    [StandIn.AxHost.ClsidAttribute("{8a7477a5-9877-4c2e-9dda-be13e8de9c46}")]
    [System.ComponentModel.DefaultEventAttribute("MouseMoveEvent")]
    [System.ComponentModel.DesignTimeVisibleAttribute(true)]
    public class AxcSysTray : StandIn.AxHost
    {
        
        /// <summary>
        /// Null until AttachInterfaces succeeds; while it is null each getter throws
        /// InvalidActiveXStateException instead of calling into the control.
        /// </summary>
        private SysTrayCtl._cSysTray ocx;
        
        private AxcSysTrayEventMulticaster eventMulticaster;

        /// <summary>
        /// Kept so DetachSink can disconnect the sink; if CreateSink failed it stays null, and the
        /// resulting exception in DetachSink is swallowed.
        /// </summary>
        private StandIn.AxHost.ConnectionPointCookie cookie;
        
        /// <summary>
        /// Passes the same class id as the attribute above, without the braces.
        /// </summary>
        public AxcSysTray() : 
                base("8a7477a5-9877-4c2e-9dda-be13e8de9c46")
        {
        }
        
        public event __cSysTray_MouseDblClickEventHandler MouseDblClick;
        
        public event __cSysTray_MouseUpEventHandler MouseUpEvent;
        
        public event __cSysTray_MouseDownEventHandler MouseDownEvent;
        
        public event __cSysTray_MouseMoveEventHandler MouseMoveEvent;
        
        public virtual bool get_InTray()
        {
            if ((this.ocx == null))
            {
                throw new StandIn.AxHost.InvalidActiveXStateException("get_InTray", StandIn.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.get_InTray();
        }
        
        public virtual string get_TrayTip()
        {
            if ((this.ocx == null))
            {
                throw new StandIn.AxHost.InvalidActiveXStateException("get_TrayTip", StandIn.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.get_TrayTip();
        }
        
        public virtual System.Drawing.Image get_TrayIcon()
        {
            if ((this.ocx == null))
            {
                throw new StandIn.AxHost.InvalidActiveXStateException("get_TrayIcon", StandIn.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // The control returns a picture object, which GetPictureFromIPicture converts into a
            // System.Drawing.Image.
            return GetPictureFromIPicture(this.ocx.get_TrayIcon());
        }
        
        protected override void CreateSink()
        {
            // Any failure, including a null ocx, is swallowed; eventMulticaster may then be set
            // while cookie stays null, and no control events reach the .NET events.
            try
            {
                this.eventMulticaster = new AxcSysTrayEventMulticaster(this);
                this.cookie = new StandIn.AxHost.ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(SysTrayCtl.__cSysTray));
            }
            catch (System.Exception)
            {
            }
        }
        
        protected override void DetachSink()
        {
            try
            {
                this.cookie.Disconnect();
            }
            catch (System.Exception)
            {
            }
        }
        
        protected override void AttachInterfaces()
        {
            try
            {
                // A failed cast leaves ocx null instead of throwing, so the problem surfaces later
                // as the getters' exception.
                this.ocx = ((SysTrayCtl._cSysTray)(this.GetOcx()));
            }
            catch (System.Exception)
            {
            }
        }
        
        internal void RaiseOnMouseDblClick(object sender, __cSysTray_MouseDblClickEvent e)
        {
            // Raising is skipped when no handler is subscribed, since invoking a null delegate
            // would throw.
            if ((this.MouseDblClick != null))
            {
                this.MouseDblClick(sender, e);
            }
        }
        
        internal void RaiseOnMouseUpEvent(object sender, __cSysTray_MouseUpEvent e)
        {
            if ((this.MouseUpEvent != null))
            {
                this.MouseUpEvent(sender, e);
            }
        }
        
        internal void RaiseOnMouseDownEvent(object sender, __cSysTray_MouseDownEvent e)
        {
            if ((this.MouseDownEvent != null))
            {
                this.MouseDownEvent(sender, e);
            }
        }
        
        internal void RaiseOnMouseMoveEvent(object sender, __cSysTray_MouseMoveEvent e)
        {
            if ((this.MouseMoveEvent != null))
            {
                this.MouseMoveEvent(sender, e);
            }
        }
    }
    
    public class __cSysTray_MouseDblClickEvent
    {
        /// <summary>
        /// The fields are public and writable so handlers can change them; the sink copies them
        /// back to the control after raising.
        /// </summary>
        public short button;
        
        public int id;
        
        public __cSysTray_MouseDblClickEvent(short button, int id)
        {
            this.button = button;
            this.id = id;
        }
    }
    
    public class __cSysTray_MouseUpEvent
    {
        public short button;
        
        public int id;
        
        public __cSysTray_MouseUpEvent(short button, int id)
        {
            this.button = button;
            this.id = id;
        }
    }
    
    public class __cSysTray_MouseDownEvent
    {
        public short button;
        
        public int id;
        
        public __cSysTray_MouseDownEvent(short button, int id)
        {
            this.button = button;
            this.id = id;
        }
    }
    
    public class __cSysTray_MouseMoveEvent
    {
        public int id;
        
        public __cSysTray_MouseMoveEvent(int id)
        {
            this.id = id;
        }
    }
    
    /// <summary>
    /// Each delegate pairs with one event class; when raised through the sink, sender is the
    /// AxcSysTray wrapper rather than the sink.
    /// </summary>
    public delegate void __cSysTray_MouseDblClickEventHandler(object sender, __cSysTray_MouseDblClickEvent e);
    
    public delegate void __cSysTray_MouseUpEventHandler(object sender, __cSysTray_MouseUpEvent e);
    
    public delegate void __cSysTray_MouseDownEventHandler(object sender, __cSysTray_MouseDownEvent e);
    
    public delegate void __cSysTray_MouseMoveEventHandler(object sender, __cSysTray_MouseMoveEvent e);

    /// <summary>
    /// Registered with the control's connection point as its __cSysTray event interface; parent is
    /// the wrapper whose Raise methods fire the .NET events.
    /// </summary>
    public class AxcSysTrayEventMulticaster : SysTrayCtl.__cSysTray
    {
        
        private AxcSysTray parent;
        
        public AxcSysTrayEventMulticaster(AxcSysTray parent)
        {
            this.parent = parent;
        }

        public virtual void MouseDblClick(ref System.Int16 button, ref System.Int32 id)
        {
            AxSysTrayCtl.__cSysTray_MouseDblClickEvent e = new AxSysTrayCtl.__cSysTray_MouseDblClickEvent(button, id);
            this.parent.RaiseOnMouseDblClick(this.parent, e);
            // Writing back through ref hands handler changes to the control: if a handler sets
            // e.button from 1 to 2, the control reads 2 when the call returns.
            button = e.button;
            id = e.id;
        }

        public virtual void MouseUp(ref System.Int16 button, ref System.Int32 id)
        {
            AxSysTrayCtl.__cSysTray_MouseUpEvent e = new AxSysTrayCtl.__cSysTray_MouseUpEvent(button, id);
            this.parent.RaiseOnMouseUpEvent(this.parent, e);
            button = e.button;
            id = e.id;
        }

        public virtual void MouseDown(ref System.Int16 button, ref System.Int32 id)
        {
            AxSysTrayCtl.__cSysTray_MouseDownEvent e = new AxSysTrayCtl.__cSysTray_MouseDownEvent(button, id);
            this.parent.RaiseOnMouseDownEvent(this.parent, e);
            button = e.button;
            id = e.id;
        }

        public virtual void MouseMove(ref System.Int32 id)
        {
            AxSysTrayCtl.__cSysTray_MouseMoveEvent e = new AxSysTrayCtl.__cSysTray_MouseMoveEvent(id);
            this.parent.RaiseOnMouseMoveEvent(this.parent, e);
            // MouseMove carries only id, so only id is written back.
            id = e.id;
        }
    }
}
