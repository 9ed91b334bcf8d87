/*
 * Declares the managed side of a COM tray control: a dispatch interface with three properties (an
 * icon picture, a string and an in-tray flag), an outgoing interface of four mouse callbacks, and
 * the plumbing that turns those callbacks into .NET events. Subscribing to an event on
 * cSysTrayClass goes through __cSysTray_Event, whose ComEventInterface attribute names
 * __cSysTray_EventProvider as the object that handles the subscription. The provider finds the
 * __cSysTray connection point once, then advises one new __cSysTray_SinkHelper per handler and
 * keeps it with its cookie. When the COM object fires a callback, each advised sink forwards it to
 * its own delegate. Every add, remove and Dispose locks the provider, and they keep its connection
 * point and sink list null or non-null together.
 */
namespace SysTrayCtl
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Outgoing callback interface the COM object calls through IDispatch; its GUID is what the
    /// provider passes to FindConnectionPoint. Every parameter is by reference, so a value changed
    /// by a handler is marshaled back to the caller.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(4240), Guid("7ECD0F73-F0EC-4B1B-B90D-F7BE4B01E9C3")]
    public interface __cSysTray
    {
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig), DispId(1)]
        void MouseMove([In, Out, MarshalAs(UnmanagedType.I4)] ref int Id);
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig), DispId(2)]
        void MouseDown([In, Out, MarshalAs(UnmanagedType.I2)] ref short Button, [In, Out, MarshalAs(UnmanagedType.I4)] ref int Id);
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig), DispId(3)]
        void MouseUp([In, Out, MarshalAs(UnmanagedType.I2)] ref short Button, [In, Out, MarshalAs(UnmanagedType.I4)] ref int Id);
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig), DispId(4)]
        void MouseDblClick([In, Out, MarshalAs(UnmanagedType.I2)] ref short Button, [In, Out, MarshalAs(UnmanagedType.I4)] ref int Id);
    }

    /// <summary>
    /// Sink object handed to Advise. With no class interface, COM sees only its __cSysTray methods.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    internal sealed class __cSysTray_SinkHelper : __cSysTray
    {
        /// <summary>
        /// A sink is created per subscription and only one of these four fields is set, so the
        /// other three callbacks reach this sink and are dropped by the null checks.
        /// </summary>
        public __cSysTray_MouseDblClickEventHandler m_MouseDblClickDelegate;
        public __cSysTray_MouseUpEventHandler m_MouseUpDelegate;
        public __cSysTray_MouseDownEventHandler m_MouseDownDelegate;
        public __cSysTray_MouseMoveEventHandler m_MouseMoveDelegate;
        /// <summary>
        /// Cookie returned by Advise. Unadvise needs it to detach exactly this sink. It stays 0
        /// until the add accessor assigns it.
        /// </summary>
        public int m_dwCookie;
        /// <summary>
        /// Passes the COM arguments by reference, so whatever the handler writes to button or id
        /// flows back out.
        /// </summary>
        public void MouseDblClick(ref short button, ref int id)
        {
            if (this.m_MouseDblClickDelegate != null) { this.m_MouseDblClickDelegate(ref button, ref id); }
        }

        public void MouseUp(ref short button, ref int id)
        {
            if (this.m_MouseUpDelegate != null) { this.m_MouseUpDelegate(ref button, ref id); }
        }

        public void MouseDown(ref short button, ref int id)
        {
            if (this.m_MouseDownDelegate != null) { this.m_MouseDownDelegate(ref button, ref id); }
        }

        /// <summary>
        /// Unlike the other three callbacks, this one carries no button value, only the id.
        /// </summary>
        public void MouseMove(ref int id)
        {
            if (this.m_MouseMoveDelegate != null) { this.m_MouseMoveDelegate(ref id); }
        }

        internal __cSysTray_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_MouseDblClickDelegate = null;
            this.m_MouseUpDelegate = null;
            this.m_MouseDownDelegate = null;
            this.m_MouseMoveDelegate = null;
        }
    }

    /// <summary>
    /// Delegate types mirror the __cSysTray methods one to one, with short for the two-byte button
    /// and int for the four-byte id. They are hidden from COM.
    /// </summary>
    [ComVisible(false)]
    public delegate void __cSysTray_MouseDblClickEventHandler([In, Out, MarshalAs(UnmanagedType.I2)] ref short Button, [In, Out, MarshalAs(UnmanagedType.I4)] ref int Id);

    [ComVisible(false)]
    public delegate void __cSysTray_MouseUpEventHandler([In, Out, MarshalAs(UnmanagedType.I2)] ref short Button, [In, Out, MarshalAs(UnmanagedType.I4)] ref int Id);

    [ComVisible(false)]
    public delegate void __cSysTray_MouseDownEventHandler([In, Out, MarshalAs(UnmanagedType.I2)] ref short Button, [In, Out, MarshalAs(UnmanagedType.I4)] ref int Id);

    [ComVisible(false)]
    public delegate void __cSysTray_MouseMoveEventHandler([In, Out, MarshalAs(UnmanagedType.I4)] ref int Id);

    /// <summary>
    /// Joins .NET event subscriptions to the COM connection point of one control instance. The four
    /// event pairs share the same pattern and the same two collections, differing only in which
    /// sink delegate field they set and compare.
    /// </summary>
    internal sealed class __cSysTray_EventProvider : __cSysTray_Event, System.IDisposable
    {
        /// <summary>
        /// Set once in the constructor and used only to look up the connection point again after it
        /// was dropped.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds every sink still advised, whichever event it belongs to. It is null whenever
        /// m_ConnectionPoint is null.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Must run before the first Advise. It is called only when m_ConnectionPoint is null, so
        /// it also starts a new empty sink list after the last handler was removed or the provider
        /// was disposed.
        /// </summary>
        private void Init()
        {
            System.Guid g = typeof(__cSysTray).GUID;
            this.m_ConnectionPointContainer.FindConnectionPoint(ref g, out this.m_ConnectionPoint);
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        public event __cSysTray_MouseDblClickEventHandler MouseDblClick
        {
            add
            {
                // Locking this serializes subscriptions across all four events and Dispose,
                // because they share the connection point and the list.
                lock (this)
                {
                    if (this.m_ConnectionPoint == null) { this.Init(); }
                    // Each handler gets its own sink and its own Advise, so subscribing the same
                    // delegate twice advises two sinks.
                    __cSysTray_SinkHelper sink = new __cSysTray_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(sink, out cookie);
                    // The cookie is stored before the sink is listed, so any sink later found in
                    // the list can be unadvised.
                    sink.m_dwCookie = cookie;
                    sink.m_MouseDblClickDelegate = value;
                    this.m_aEventSinkHelpers.Add(sink);
                }
            }
            remove
            {
                lock (this)
                {
                    // A null list means nothing is advised, so count 0 makes remove do nothing.
                    int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if (0 < count)
                    {
                        do
                        {
                            __cSysTray_SinkHelper sink = ((__cSysTray_SinkHelper)(this.m_aEventSinkHelpers[index]));
                            // Delegate equality compares target and method, so a new delegate for
                            // the same method still matches. Only the first match is removed, so a
                            // handler added twice needs two removes.
                            if ((sink.m_MouseDblClickDelegate != null) && (sink.m_MouseDblClickDelegate.Equals(value)))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sink.m_dwCookie);
                                // count is taken before RemoveAt. For example, with two sinks
                                // listed, removing one leaves one and keeps the connection point.
                                if (1 < count)
                                    break;
                                // This was the last sink (count 1), so the connection point and
                                // list are dropped, and the next add calls Init again.
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            ++index;
                        }
                        while (index < count);
                    }
                }
            }
        }

        /// <summary>
        /// Same add and remove pattern as MouseDblClick, applied to the MouseUp delegate field of
        /// each sink.
        /// </summary>
        public event __cSysTray_MouseUpEventHandler MouseUp
        {
            add
            {
                lock (this)
                {
                    if (this.m_ConnectionPoint == null) { this.Init(); }
                    __cSysTray_SinkHelper sink = new __cSysTray_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(sink, out cookie);
                    sink.m_dwCookie = cookie;
                    sink.m_MouseUpDelegate = value;
                    this.m_aEventSinkHelpers.Add(sink);
                }
            }
            remove
            {
                lock (this)
                {
                    int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if (0 < count)
                    {
                        do
                        {
                            __cSysTray_SinkHelper sink = ((__cSysTray_SinkHelper)(this.m_aEventSinkHelpers[index]));
                            if ((sink.m_MouseUpDelegate != null) && (sink.m_MouseUpDelegate.Equals(value)))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sink.m_dwCookie);
                                if (1 < count)
                                    break;
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            ++index;
                        }
                        while (index < count);
                    }
                }
            }
        }

        /// <summary>
        /// Same pattern again, matching sinks on their MouseDown delegate.
        /// </summary>
        public event __cSysTray_MouseDownEventHandler MouseDown
        {
            add
            {
                lock (this)
                {
                    if (this.m_ConnectionPoint == null) { this.Init(); }
                    __cSysTray_SinkHelper sink = new __cSysTray_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(sink, out cookie);
                    sink.m_dwCookie = cookie;
                    sink.m_MouseDownDelegate = value;
                    this.m_aEventSinkHelpers.Add(sink);
                }
            }
            remove
            {
                lock (this)
                {
                    int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if (0 < count)
                    {
                        do
                        {
                            __cSysTray_SinkHelper sink = ((__cSysTray_SinkHelper)(this.m_aEventSinkHelpers[index]));
                            if ((sink.m_MouseDownDelegate != null) && (sink.m_MouseDownDelegate.Equals(value)))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sink.m_dwCookie);
                                if (1 < count)
                                    break;
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            ++index;
                        }
                        while (index < count);
                    }
                }
            }
        }

        /// <summary>
        /// Same pattern for MouseMove, whose handler receives only the id.
        /// </summary>
        public event __cSysTray_MouseMoveEventHandler MouseMove
        {
            add
            {
                lock (this)
                {
                    if (this.m_ConnectionPoint == null) { this.Init(); }
                    __cSysTray_SinkHelper sink = new __cSysTray_SinkHelper();
                    int cookie = 0;
                    this.m_ConnectionPoint.Advise(sink, out cookie);
                    sink.m_dwCookie = cookie;
                    sink.m_MouseMoveDelegate = value;
                    this.m_aEventSinkHelpers.Add(sink);
                }
            }
            remove
            {
                lock (this)
                {
                    int count = this.m_aEventSinkHelpers == null ? 0 : this.m_aEventSinkHelpers.Count;
                    int index = 0;
                    if (0 < count)
                    {
                        do
                        {
                            __cSysTray_SinkHelper sink = ((__cSysTray_SinkHelper)(this.m_aEventSinkHelpers[index]));
                            if ((sink.m_MouseMoveDelegate != null) && (sink.m_MouseMoveDelegate.Equals(value)))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sink.m_dwCookie);
                                if (1 < count)
                                    break;
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            ++index;
                        }
                        while (index < count);
                    }
                }
            }
        }

        /// <summary>
        /// A_1 is the COM object itself. The cast queries it for IConnectionPointContainer and
        /// throws InvalidCastException if that interface is missing. The connection point lookup
        /// waits for the first add.
        /// </summary>
        public __cSysTray_EventProvider(object A_1)
        {
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(A_1));
        }

        /// <summary>
        /// Detaches every remaining sink of all four events at once. It does nothing if no handler
        /// is subscribed, so calling it twice is harmless.
        /// </summary>
        public void Dispose()
        {
            lock (this)
            {
                if (this.m_ConnectionPoint != null)
                {
                    // Each stored cookie is unadvised before the references are cleared, so the
                    // COM object stops calling these sinks.
                    foreach (__cSysTray_SinkHelper sink in this.m_aEventSinkHelpers) { this.m_ConnectionPoint.Unadvise(sink.m_dwCookie); }
                    this.m_ConnectionPoint = null;
                    this.m_aEventSinkHelpers = null;
                }
            }
            System.GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// The CoClass attribute lets code write new cSysTray() and get a cSysTrayClass instance behind
    /// this interface.
    /// </summary>
    [ComImport, TypeLibType(4304), Guid("8D769CE6-F81A-4505-A16F-A000AEA10AD3"), CoClass(typeof(cSysTrayClass))]
    public interface cSysTray : _cSysTray
    {
    }

    /// <summary>
    /// Creatable COM class whose members are extern and run through COM interop. The
    /// ComSourceInterfaces attribute names __cSysTray as the interface whose callbacks become the
    /// four events below.
    /// </summary>
    [ComImport, Guid("8A7477A5-9877-4C2E-9DDA-BE13E8DE9C46"), ComSourceInterfaces("SysTrayCtl.__cSysTray\0\0"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FControl)]
    public class cSysTrayClass : cSysTray, _cSysTray, __cSysTray_Event
    {
        /// <summary>
        /// Each property is split into get_ and set_ methods sharing one DispId, told apart as
        /// property get and put.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030001)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern stdole.StdPicture get_TrayIcon();
        /// <summary>
        /// Setters take their value by reference, so callers pass a variable, not a literal.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030001)]
        public virtual extern void set_TrayIcon([In, Out, MarshalAs(UnmanagedType.Interface)] ref stdole.StdPicture p0);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(-517)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TrayTip();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-517)]
        public virtual extern void set_TrayTip([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030000)]
        public virtual extern bool get_InTray();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030000)]
        public virtual extern void set_InTray([In, Out] ref bool p0);

        /// <summary>
        /// Adding or removing handlers on these events goes through the __cSysTray_Event provider
        /// rather than a field in this class.
        /// </summary>
        public virtual extern event __cSysTray_MouseDblClickEventHandler MouseDblClick;

        public virtual extern event __cSysTray_MouseUpEventHandler MouseUp;

        public virtual extern event __cSysTray_MouseDownEventHandler MouseDown;

        public virtual extern event __cSysTray_MouseMoveEventHandler MouseMove;
    }

    /// <summary>
    /// Event view of __cSysTray. ComEventInterface pairs the source interface with
    /// __cSysTray_EventProvider, which implements these events.
    /// </summary>
    [TypeLibType(4240), ComVisible(false), ComEventInterface(typeof(__cSysTray), typeof(__cSysTray_EventProvider))]
    public interface __cSysTray_Event
    {
        event __cSysTray_MouseDblClickEventHandler MouseDblClick;

        event __cSysTray_MouseUpEventHandler MouseUp;

        event __cSysTray_MouseDownEventHandler MouseDown;

        event __cSysTray_MouseMoveEventHandler MouseMove;
    }

    /// <summary>
    /// Dispatch interface carrying the three properties. cSysTray extends it with the same GUID, so
    /// the class exposes them under both interface types.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(4304), Guid("8D769CE6-F81A-4505-A16F-A000AEA10AD3")]
    public interface _cSysTray
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030001)]
        [return: MarshalAs(UnmanagedType.Interface)]
        stdole.StdPicture get_TrayIcon();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030001)]
        void set_TrayIcon([In, Out, MarshalAs(UnmanagedType.Interface)] ref stdole.StdPicture p0);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-517)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TrayTip();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-517)]
        void set_TrayTip([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030000)]
        bool get_InTray();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x68030000)]
        void set_InTray([In, Out] ref bool p0);
    }
}
