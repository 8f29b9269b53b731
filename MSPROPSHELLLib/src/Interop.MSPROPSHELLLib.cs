/*
 * Exposes a COM property-sheet component to .NET: a creatable class forwards page, object, apply,
 * refresh, load, update, validate, property-store and help calls to the COM object by dispatch
 * identifier. An event provider relays the component's page-changing and page-changed
 * notifications to .NET delegates. Each handler added through the provider gets its own sink
 * object, which is advised on the component's connection point and kept with its cookie so that
 * removing the handler can unadvise it. The connection point is looked up on the first add and
 * released when the last sink is removed, and the next add looks it up again.
 */
namespace MSPROPSHELLLib {
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    /// <summary>
    /// Creatable COM class. ComSourceInterfaces names the event interface in a
    /// double-null-terminated list, so the runtime wires the class's events through the
    /// connection-point event provider below.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("E297AB5E-40B0-41BD-9E06-E4144084EE5F")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComSourceInterfaces("MSPROPSHELLLib._IMSPropShellEvents\0\0")]
    [ComImport()]
    public class MSPropShellClass : IMSPropShell, MSPropShell, _IMSPropShellEvents_Event {
        
        /// <summary>
        /// Each extern InternalCall member has no managed body, and the runtime forwards the call
        /// to the underlying COM object. The DispId must match the component's dispatch table.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void AddPage([In()] [MarshalAs(UnmanagedType.IUnknown)] object pUnknown);
        /// <summary>
        /// Returns the page at Index as a raw IUnknown, which the caller must cast to the interface
        /// it expects.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IUnknown)]
        public virtual extern object GetPage([In()] int Index);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void RemoveAllPages();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void AddObject([In()] [MarshalAs(UnmanagedType.IUnknown)] object pUnknown);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern void RemoveAllObjects();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void Apply();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void Refresh();
        [DispId(8)]
        public virtual extern int PageCount {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(8)]
            get;
        }
        [DispId(9)]
        public virtual extern bool AutoRefresh {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(9)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(9)]
            set;
        }
        [DispId(10)]
        public virtual extern int PageIndex {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(10)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(10)]
            set;
        }
        [DispId(11)]
        public virtual extern PSSTYLE Style {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(11)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(11)]
            set;
        }
        [DispId(12)]
        public virtual extern int LocaleID {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(12)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(12)]
            set;
        }
        [DispId(13)]
        public virtual extern int ApplyIndex {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(13)]
            get;
        }
        [DispId(14)]
        public virtual extern bool InitNew {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(14)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(14)]
            set;
        }
        [DispId(15)]
        public virtual extern short TabWidth {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(15)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(15)]
            set;
        }
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(16)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_PageTitle([In()] int Index);
        /// <summary>
        /// SpecialName with the get_ prefix marks this as the getter of an indexed PageHasHelp
        /// property rather than a plain method.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(17)]
        public virtual extern bool get_PageHasHelp([In()] int Index);
        /// <summary>
        /// Takes the same page index as get_PageHasHelp.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(18)]
        public virtual extern void ShowPageHelp([In()] int Index);
        [DispId(19)]
        public virtual extern bool IsDirty {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(19)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(19)]
            set;
        }
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(20)]
        public virtual extern void ResetBag();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(21)]
        public virtual extern void ResetBagFromEngine([In()] bool fForce);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(22)]
        public virtual extern void Load();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(23)]
        public virtual extern void Update();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        public virtual extern void Validate();
        /// <summary>
        /// UnmanagedType.Struct passes var as a VARIANT, and bstrValue travels as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(25)]
        public virtual extern void ModifyProperty([In()] int lIDRecepient, [In()] [MarshalAs(UnmanagedType.BStr)] string bstrValue, [In()] int lParam1, [In()] [MarshalAs(UnmanagedType.Struct)] object @var);
        public virtual extern event _IMSPropShellEvents_OnPageChangingEventHandler OnPageChanging;
        public virtual extern event _IMSPropShellEvents_OnPageChangedEventHandler OnPageChanged;
    }
    
    /// <summary>
    /// One sink is created for each added handler. The component calls every advised sink for both
    /// events, and each method forwards only if its own delegate field is set, so a sink built for
    /// one event ignores the other.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class _IMSPropShellEvents_SinkHelper : _IMSPropShellEvents {
        public _IMSPropShellEvents_OnPageChangedEventHandler m_OnPageChangedDelegate;
        public _IMSPropShellEvents_OnPageChangingEventHandler m_OnPageChangingDelegate;
        /// <summary>
        /// Cookie returned by Advise, which the provider passes back to Unadvise to detach exactly
        /// this sink.
        /// </summary>
        public int m_dwCookie;
        public void OnPageChanged(int index) {
            if ((this.m_OnPageChangedDelegate != null)) {
                this.m_OnPageChangedDelegate(index);
            }
        }
        /// <summary>
        /// allow travels both ways. A handler that sets it to false vetoes the page switch. When no
        /// changing delegate is set, the value goes back to the component untouched.
        /// </summary>
        public void OnPageChanging(int index, ref bool allow) {
            if ((this.m_OnPageChangingDelegate != null)) {
                this.m_OnPageChangingDelegate(index, ref allow);
            }
        }
        /// <summary>
        /// Internal, so only code in this assembly creates sinks. The cookie stays zero until
        /// Advise fills it in.
        /// </summary>
        internal _IMSPropShellEvents_SinkHelper() {
            this.m_dwCookie = 0;
            m_OnPageChangedDelegate = null;
            m_OnPageChangingDelegate = null;
        }
    }
    
    /// <summary>
    /// Dual interface whose dispatch identifiers equal those on the class members, so calls work
    /// through either the vtable or IDispatch.
    /// </summary>
    [Guid("119338AA-F278-47CC-9F88-500E86510B66")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface IMSPropShell {
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        void AddPage([In()] [MarshalAs(UnmanagedType.IUnknown)] object pUnknown);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IUnknown)]
        object GetPage([In()] int Index);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        void RemoveAllPages();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        void AddObject([In()] [MarshalAs(UnmanagedType.IUnknown)] object pUnknown);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        void RemoveAllObjects();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        void Apply();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        void Refresh();
        [DispId(8)]
        int PageCount {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(8)]
            get;
        }
        [DispId(9)]
        bool AutoRefresh {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(9)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(9)]
            set;
        }
        [DispId(10)]
        int PageIndex {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(10)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(10)]
            set;
        }
        [DispId(11)]
        PSSTYLE Style {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(11)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(11)]
            set;
        }
        [DispId(12)]
        int LocaleID {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(12)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(12)]
            set;
        }
        [DispId(13)]
        int ApplyIndex {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(13)]
            get;
        }
        [DispId(14)]
        bool InitNew {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(14)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(14)]
            set;
        }
        [DispId(15)]
        short TabWidth {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(15)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(15)]
            set;
        }
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(16)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_PageTitle([In()] int Index);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(17)]
        bool get_PageHasHelp([In()] int Index);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(18)]
        void ShowPageHelp([In()] int Index);
        [DispId(19)]
        bool IsDirty {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(19)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(19)]
            set;
        }
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(20)]
        void ResetBag();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(21)]
        void ResetBagFromEngine([In()] bool fForce);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(22)]
        void Load();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(23)]
        void Update();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        void Validate();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(25)]
        void ModifyProperty([In()] int lIDRecepient, [In()] [MarshalAs(UnmanagedType.BStr)] string bstrValue, [In()] int lParam1, [In()] [MarshalAs(UnmanagedType.Struct)] object @var);
    }
    
    /// <summary>
    /// Coclass interface: .NET code writes new MSPropShell() and gets an MSPropShellClass.
    /// </summary>
    [Guid("119338AA-F278-47CC-9F88-500E86510B66")]
    [CoClass(typeof(MSPropShellClass))]
    [ComImport()]
    public interface MSPropShell : IMSPropShell, _IMSPropShellEvents_Event {
    }

    /// <summary>
    /// The class's events; the runtime hands += and -= on them to the event provider.
    /// </summary>
    [ComEventInterface(typeof(_IMSPropShellEvents), typeof(_IMSPropShellEvents_EventProvider))]
    [ComVisible(false)]
    public interface _IMSPropShellEvents_Event {
        event _IMSPropShellEvents_OnPageChangingEventHandler OnPageChanging;
        event _IMSPropShellEvents_OnPageChangedEventHandler OnPageChanged;
    }

    /// <summary>
    /// The events of _IMSPropShellEvents_Event, each accessor calling the add_ or remove_ method.
    /// </summary>
    internal sealed partial class _IMSPropShellEvents_EventProvider {
        event _IMSPropShellEvents_OnPageChangingEventHandler _IMSPropShellEvents_Event.OnPageChanging {
            add { add_OnPageChanging(value); }
            remove { remove_OnPageChanging(value); }
        }
        event _IMSPropShellEvents_OnPageChangedEventHandler _IMSPropShellEvents_Event.OnPageChanged {
            add { add_OnPageChanged(value); }
            remove { remove_OnPageChanged(value); }
        }
    }

    internal sealed partial class _IMSPropShellEvents_EventProvider : _IMSPropShellEvents_Event, IDisposable {
        
        // Connection point container
        private System.Runtime.InteropServices.UCOMIConnectionPointContainer m_ConnectionPointContainer;
        // Maintain event handler lists
        private System.Collections.ArrayList m_aEventSinkHelpers;
        // Connection point for _IMSPropShellEvents events
        private System.Runtime.InteropServices.UCOMIConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Asks the container for the connection point of _IMSPropShellEvents, then starts an
        /// empty sink list. It is called only when no connection point is held.
        /// </summary>
        private void Init() {
            System.Guid eventsGuid = typeof(_IMSPropShellEvents).GUID;
            m_ConnectionPointContainer.FindConnectionPoint(ref eventsGuid, out m_ConnectionPoint);
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        //
        // Adds the specified delegate for the OnPageChanged event 
        //
        public void add_OnPageChanged(_IMSPropShellEvents_OnPageChangedEventHandler D) {
            // Locks on the provider so that adding and removing sinks, and the lazy lookup, never
            // interleave between threads.
            System.Threading.Monitor.Enter(this);
            try {
                // A null connection point means either that no handler was ever added or that the
                // last one was removed. In both cases Init rebuilds the connection point and the
                // list.
                if ((m_ConnectionPoint == null)) {
                    this.Init();
                }
                _IMSPropShellEvents_SinkHelper eventSink = new _IMSPropShellEvents_SinkHelper();
                // Advise registers the sink with the component and returns the cookie that
                // remove_OnPageChanged later hands to Unadvise.
                m_ConnectionPoint.Advise(eventSink, out eventSink.m_dwCookie);
                eventSink.m_OnPageChangedDelegate = D;
                this.m_aEventSinkHelpers.Add(eventSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        //
        // Removes the specified delegate for the OnPageChanged event. 
        //
        public void remove_OnPageChanged(_IMSPropShellEvents_OnPageChangedEventHandler D) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers == null)) {
                    return;
                }
                // The count is read before any removal, so a value of one below means the matched
                // sink was the only one left. For example, with one changed handler and one
                // changing handler attached, removing the first sees 2 and keeps the connection,
                // and removing the second later sees 1 and releases it.
                int sinkCount = m_aEventSinkHelpers.Count;
                int sinkIndex = 0;
                if ((sinkIndex < sinkCount)) {
                    do {
                        _IMSPropShellEvents_SinkHelper eventSink = ((_IMSPropShellEvents_SinkHelper)(m_aEventSinkHelpers[sinkIndex]));
                        // Only sinks carrying a changed delegate are compared, by delegate
                        // equality, so a changing sink is never removed here. Only the first match
                        // is removed, so a delegate added twice needs two removals.
                        if (((eventSink.m_OnPageChangedDelegate != null) && eventSink.m_OnPageChangedDelegate.Equals(D))) {
                            m_aEventSinkHelpers.RemoveAt(sinkIndex);
                            // Unadvise with the stored cookie stops the component calling this
                            // sink.
                            m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                            // When this was the last sink, the connection point's COM reference is
                            // released and both fields are cleared, so the next add starts again
                            // through Init.
                            if ((sinkCount <= 1)) {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                        sinkIndex = (sinkIndex + 1);
                    } while ((sinkIndex < sinkCount));
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        //
        // Adds the specified delegate for the OnPageChanging event 
        //
        public void add_OnPageChanging(_IMSPropShellEvents_OnPageChangingEventHandler D) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    this.Init();
                }
                // Same steps as add_OnPageChanged, except the new sink carries only the changing
                // delegate, so it forwards veto requests and ignores page-changed calls.
                _IMSPropShellEvents_SinkHelper eventSink = new _IMSPropShellEvents_SinkHelper();
                m_ConnectionPoint.Advise(eventSink, out eventSink.m_dwCookie);
                eventSink.m_OnPageChangingDelegate = D;
                this.m_aEventSinkHelpers.Add(eventSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        //
        // Removes the specified delegate for the OnPageChanging event. 
        //
        public void remove_OnPageChanging(_IMSPropShellEvents_OnPageChangingEventHandler D) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers == null)) {
                    return;
                }
                int sinkCount = m_aEventSinkHelpers.Count;
                int sinkIndex = 0;
                if ((sinkIndex < sinkCount)) {
                    do {
                        _IMSPropShellEvents_SinkHelper eventSink = ((_IMSPropShellEvents_SinkHelper)(m_aEventSinkHelpers[sinkIndex]));
                        // Matches only sinks that hold a changing delegate. It otherwise follows
                        // remove_OnPageChanged, including releasing the connection point when the
                        // list held a single sink.
                        if (((eventSink.m_OnPageChangingDelegate != null) && eventSink.m_OnPageChangingDelegate.Equals(D))) {
                            m_aEventSinkHelpers.RemoveAt(sinkIndex);
                            m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                            if ((sinkCount <= 1)) {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                        sinkIndex = (sinkIndex + 1);
                    } while ((sinkIndex < sinkCount));
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// The container is cast to the connection-point container interface, and Init later asks
        /// it for the event connection point.
        /// </summary>
        public _IMSPropShellEvents_EventProvider(object container) {
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.UCOMIConnectionPointContainer)(container));
        }
        /// <summary>
        /// Invokes the inherited Finalize on this instance through reflection, then tells the
        /// garbage collector not to finalize it.
        /// </summary>
        public void Dispose() {
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            System.GC.SuppressFinalize(this);
        }
    }
    
    /// <summary>
    /// Dispatch-only event interface, so the component raises events through IDispatch using these
    /// DispIds. The sink helper implements it.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [Guid("DF8AD1EA-FCAA-4455-8772-B4F539488EE3")]
    [ComImport()]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _IMSPropShellEvents {
        
        /// <summary>
        /// bAllow is in and out, so the component reads back whatever the handlers leave in it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        void OnPageChanging([In()] int Index, [In()] [Out()] ref bool bAllow);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        void OnPageChanged([In()] int Index);
    }

    /// <summary>
    /// Delegate that .NET code attaches for the changing event. Because bAllow is passed by ref, a
    /// handler can set it to refuse the switch.
    /// </summary>
    [ComVisible(false)]
    public delegate void _IMSPropShellEvents_OnPageChangingEventHandler([In()] int Index, [In()] [Out()] ref bool bAllow);

    [ComVisible(false)]
    public delegate void _IMSPropShellEvents_OnPageChangedEventHandler([In()] int Index);
    
    /// <summary>
    /// Tab placement styles for the sheet: no tabs, tabs on top, or tabs at the bottom.
    /// </summary>
    [Guid("C3003841-7A40-4091-8B96-996910610EB9")]
    public enum PSSTYLE {
        
        pssNoTabs = 0,
        
        pssTabsTop = 1,
        
        pssTabsBottom = 2,
    }
}
