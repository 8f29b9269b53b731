/*
 * Hosts a COM property-sheet control inside a Windows Forms AxHost and relays its settings,
 * commands and page-change notifications to .NET code. AttachInterfaces casts the hosted object to
 * IMSPropShell and stores it in ocx. Every property and method then forwards to ocx, and throws
 * InvalidActiveXStateException while ocx is still null. CreateSink connects an
 * AxMSPropShellEventMulticaster to the control's _IMSPropShellEvents connection point; it needs
 * ocx to be set already. The multicaster wraps each callback's arguments in an event object and
 * hands it to the host's internal Raise methods, which fire the public events. For a page change
 * that is still pending, the handlers' bAllow answer is copied back to the COM caller, so a
 * handler can cancel the change.
 */
namespace AxMSPROPSHELLLib
{
    using System;
    using System.ComponentModel;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    /// <summary>
    /// DefaultEvent makes the designer create an OnPageChanging handler when the control is
    /// double-clicked; the CLSID here is the same string the constructor passes to AxHost.
    /// </summary>
    [DefaultEvent("OnPageChanging")]
    [AxHost.ClsidAttribute("{e297ab5e-40b0-41bd-9e06-e4144084ee5f}")]
    [DesignTimeVisible(true)]
    public class AxMSPropShell : AxHost
    {
        /// <summary>
        /// Stays null until AttachInterfaces succeeds; it is also null if the cast there fails, so
        /// every member below checks it before use.
        /// </summary>
        private MSPROPSHELLLib.IMSPropShell ocx = null;
        /// <summary>
        /// Held in a field so the sink object stays referenced for as long as the connection point
        /// uses it.
        /// </summary>
        private AxMSPropShellEventMulticaster eventMulticaster;
        /// <summary>
        /// The connection created in CreateSink; DetachSink disconnects it, and it stays null if
        /// CreateSink failed.
        /// </summary>
        private AxHost.ConnectionPointCookie cookie;

        /// <summary>
        /// AxHost creates the COM object from this CLSID string.
        /// </summary>
        public AxMSPropShell() : base("e297ab5e-40b0-41bd-9e06-e4144084ee5f")
        {
        }

        /// <summary>
        /// Read-only count reported by the control; there is no setter, so pages change only
        /// through AddPage and RemoveAllPages.
        /// </summary>
        [DispId(8)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual System.Int32 PageCount
        {
            get
            {
                // Same guard as in every member: touching the control before its interface is
                // attached raises InvalidActiveXStateException, which names the member and the
                // kind of access.
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("PageCount", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.PageCount;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(9)]
        public virtual System.Boolean AutoRefresh
        {
            get
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("AutoRefresh", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.AutoRefresh;
            }
            set
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("AutoRefresh", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.AutoRefresh = value;
            }
        }

        [DispId(10)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual System.Int32 PageIndex
        {
            get
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("PageIndex", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.PageIndex;
            }
            set
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("PageIndex", AxHost.ActiveXInvokeKind.PropertySet);
                // The value goes to the control unchecked, so any range check on the index is left
                // to the COM side.
                ocx.PageIndex = value;
            }
        }

        [DispId(11)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual MSPROPSHELLLib.PSSTYLE Style
        {
            get
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("Style", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.Style;
            }
            set
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("Style", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.Style = value;
            }
        }

        [DispId(12)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual System.Int32 LocaleID
        {
            get
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("LocaleID", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.LocaleID;
            }
            set
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("LocaleID", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.LocaleID = value;
            }
        }

        /// <summary>
        /// Read-only value taken straight from the control; this wrapper never computes or caches
        /// it.
        /// </summary>
        [DispId(13)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual System.Int32 ApplyIndex
        {
            get
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("ApplyIndex", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.ApplyIndex;
            }
        }

        [DispId(14)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual System.Boolean InitNew
        {
            get
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("InitNew", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.InitNew;
            }
            set
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("InitNew", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.InitNew = value;
            }
        }

        /// <summary>
        /// Declared as Int16, so callers must narrow wider values to fit -32768 to 32767 before
        /// assigning.
        /// </summary>
        [DispId(15)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual System.Int16 TabWidth
        {
            get
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("TabWidth", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.TabWidth;
            }
            set
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("TabWidth", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.TabWidth = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(19)]
        public virtual System.Boolean IsDirty
        {
            get
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("IsDirty", AxHost.ActiveXInvokeKind.PropertyGet);
                return ocx.IsDirty;
            }
            set
            {
                if (ocx == null)
                    throw new AxHost.InvalidActiveXStateException("IsDirty", AxHost.ActiveXInvokeKind.PropertySet);
                ocx.IsDirty = value;
            }
        }

        /// <summary>
        /// Raised through RaiseOnOnPageChanged; the sender is this control.
        /// </summary>
        public event _IMSPropShellEvents_OnPageChangedEventHandler OnPageChanged;

        /// <summary>
        /// Raised through RaiseOnOnPageChanging; handlers can set bAllow to false on the argument
        /// to cancel the change.
        /// </summary>
        public event _IMSPropShellEvents_OnPageChangingEventHandler OnPageChanging;

        /// <summary>
        /// All four arguments go to the COM method unchanged.
        /// </summary>
        public virtual void ModifyProperty(System.Int32 lIDRecepient, System.String bstrValue, System.Int32 lParam1, System.Object var)
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("ModifyProperty", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.ModifyProperty(lIDRecepient, bstrValue, lParam1, var);
        }

        public virtual void Validate()
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("Validate", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.Validate();
        }

        /// <summary>
        /// Named CtlUpdate rather than Update because Control already has an Update method; this
        /// calls the COM control's Update.
        /// </summary>
        public virtual void CtlUpdate()
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("CtlUpdate", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.Update();
        }

        public virtual void Load()
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("Load", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.Load();
        }

        public virtual void ResetBagFromEngine(System.Boolean fForce)
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("ResetBagFromEngine", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.ResetBagFromEngine(fForce);
        }

        public virtual void ResetBag()
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("ResetBag", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.ResetBag();
        }

        public virtual void ShowPageHelp(System.Int32 index)
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("ShowPageHelp", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.ShowPageHelp(index);
        }

        /// <summary>
        /// Exposed as a method because the value is looked up by page index.
        /// </summary>
        public virtual System.Boolean get_PageHasHelp(System.Int32 index)
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("get_PageHasHelp", AxHost.ActiveXInvokeKind.MethodInvoke);
            return ocx.get_PageHasHelp(index);
        }

        public virtual string get_PageTitle(System.Int32 index)
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("get_PageTitle", AxHost.ActiveXInvokeKind.MethodInvoke);
            return ocx.get_PageTitle(index);
        }

        /// <summary>
        /// Named CtlRefresh so it does not hide Control.Refresh; it calls the COM control's
        /// Refresh.
        /// </summary>
        public virtual void CtlRefresh()
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("CtlRefresh", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.Refresh();
        }

        public virtual void Apply()
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("Apply", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.Apply();
        }

        public virtual void RemoveAllObjects()
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("RemoveAllObjects", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.RemoveAllObjects();
        }

        /// <summary>
        /// The object goes to the control as is; this wrapper neither checks nor keeps it.
        /// </summary>
        public virtual void AddObject(System.Object pUnknown)
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("AddObject", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.AddObject(pUnknown);
        }

        public virtual void RemoveAllPages()
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("RemoveAllPages", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.RemoveAllPages();
        }

        public virtual Object GetPage(System.Int32 index)
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("GetPage", AxHost.ActiveXInvokeKind.MethodInvoke);
            return ocx.GetPage(index);
        }

        /// <summary>
        /// Same pass-through as AddObject, but it adds a page instead.
        /// </summary>
        public virtual void AddPage(System.Object pUnknown)
        {
            if (ocx == null)
                throw new AxHost.InvalidActiveXStateException("AddPage", AxHost.ActiveXInvokeKind.MethodInvoke);
            ocx.AddPage(pUnknown);
        }

        /// <summary>
        /// Any failure here, including ocx still being null, is swallowed. In that case no error
        /// surfaces and neither event ever fires.
        /// </summary>
        protected override void CreateSink()
        {
            try
            {
                eventMulticaster = new AxMSPropShellEventMulticaster(this);
                // Registers the multicaster as the sink for _IMSPropShellEvents on the control;
                // the returned cookie is what DetachSink releases.
                cookie = new AxHost.ConnectionPointCookie(ocx, eventMulticaster, typeof(MSPROPSHELLLib._IMSPropShellEvents));
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// If CreateSink failed, cookie is null; the resulting exception is caught, so detaching
        /// still completes quietly.
        /// </summary>
        protected override void DetachSink()
        {
            try
            {
                cookie.Disconnect();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// A failed cast is swallowed and leaves ocx null, so later member access throws
        /// InvalidActiveXStateException instead of failing here.
        /// </summary>
        protected override void AttachInterfaces()
        {
            try
            {
                ocx = (MSPROPSHELLLib.IMSPropShell)GetOcx();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// The null check skips raising when nothing is subscribed; subscribed handlers run one
        /// after another in subscription order.
        /// </summary>
        internal void RaiseOnOnPageChanged(object sender, _IMSPropShellEvents_OnPageChangedEvent e)
        {
            if (OnPageChanged != null)
                OnPageChanged(sender, e);
        }

        /// <summary>
        /// Handlers run in subscription order and share one argument object, so the last handler to
        /// write bAllow decides the outcome.
        /// </summary>
        internal void RaiseOnOnPageChanging(object sender, _IMSPropShellEvents_OnPageChangingEvent e)
        {
            if (OnPageChanging != null)
                OnPageChanging(sender, e);
        }
    }

    /// <summary>
    /// Argument for OnPageChanged; index is the page number the control reported.
    /// </summary>
    public class _IMSPropShellEvents_OnPageChangedEvent
    {
        public int index;
        public _IMSPropShellEvents_OnPageChangedEvent (int index)
        {
            this.index = index;
        }
    }

    /// <summary>
    /// Argument for OnPageChanging; bAllow starts with the value the control passed in and is read
    /// back once the handlers return.
    /// </summary>
    public class _IMSPropShellEvents_OnPageChangingEvent
    {
        public int index;
        public bool bAllow;
        public _IMSPropShellEvents_OnPageChangingEvent (int index, bool bAllow)
        {
            this.index = index;
            this.bAllow = bAllow;
        }
    }
    /// <summary>
    /// Signatures of the two public events; sender is the AxMSPropShell, not the COM object.
    /// </summary>
    public delegate void _IMSPropShellEvents_OnPageChangedEventHandler(object sender, _IMSPropShellEvents_OnPageChangedEvent e);
    public delegate void _IMSPropShellEvents_OnPageChangingEventHandler(object sender, _IMSPropShellEvents_OnPageChangingEvent e);

    /// <summary>
    /// Sink the COM control calls; each callback is turned into a .NET event on the parent control.
    /// </summary>
    public class AxMSPropShellEventMulticaster : MSPROPSHELLLib._IMSPropShellEvents
    {
        /// <summary>
        /// Set once in the constructor; every callback raises its event on this control.
        /// </summary>
        AxMSPropShell parent;

        public AxMSPropShellEventMulticaster(AxMSPropShell parent)
        {
            this.parent = parent;
        }

        public virtual void OnPageChanged(System.Int32 index)
        {
            _IMSPropShellEvents_OnPageChangedEvent e = new _IMSPropShellEvents_OnPageChangedEvent(index);
            parent.RaiseOnOnPageChanged(parent, e);
        }

        /// <summary>
        /// For example, if the control calls in with index 2 and bAllow true and a handler sets
        /// e.bAllow to false, the ref parameter returns false and the change is cancelled.
        /// </summary>
        public virtual void OnPageChanging(System.Int32 index, ref System.Boolean bAllow)
        {
            _IMSPropShellEvents_OnPageChangingEvent e = new _IMSPropShellEvents_OnPageChangingEvent(index, bAllow);
            parent.RaiseOnOnPageChanging(parent, e);
            // Without this copy back, a handler's veto would never reach the COM control.
            bAllow = e.bAllow;
        }

    }
}
