/*
 * Hosts an ActiveX print-preview control in Windows Forms, and wraps an XGIS_Viewer in a plain
 * Control. AxXGIS_ControlPrintPreview follows the AxHost lifecycle. AttachInterfaces casts the
 * hosted object to IXGIS_ControlPrintPreview and stores it in ocx. CreateSink then connects an
 * AxXGIS_ControlPrintPreviewEventMulticaster to the control's event interface through a
 * ConnectionPointCookie, and DetachSink disconnects it. Apart from Enabled and the lifecycle
 * overrides, every member of that class checks ocx, throws InvalidActiveXStateException while it
 * is null, and otherwise forwards the call unchanged. AxXGIS_ViewerWnd needs no such checks
 * because its viewer is created with the wrapper.
 */
namespace AxEvvaVik {
    using System;
    using System.Windows.Forms;
    using System.ComponentModel;
    using System.Drawing;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// Support for ActiveX control 'EvvaVik.XGIS_ControlPrintPreview'
    ///  </summary>
    [System.Windows.Forms.AxHost.ClsidAttribute("{210609d6-bb9e-4245-9738-790e8ce9421f}")]
    [DesignTimeVisible(true)]
    public class AxXGIS_ControlPrintPreview : AxHost {
        
        /// <summary>
        /// The hosted control seen through its COM interface. It is null until AttachInterfaces
        /// succeeds, and each forwarding member tests it before use.
        /// </summary>
        private EvvaVik.IXGIS_ControlPrintPreview ocx;
        
        /// <summary>
        /// Created in CreateSink and holds a reference back to this wrapper; it is the object the
        /// connection point delivers events to.
        /// </summary>
        private AxXGIS_ControlPrintPreviewEventMulticaster eventMulticaster;
        
        /// <summary>
        /// Connection between the control's event source and eventMulticaster, which DetachSink
        /// disconnects. It stays null if CreateSink fails before the cookie is assigned.
        /// </summary>
        private AxHost.ConnectionPointCookie cookie;
        
        /// <summary>
        /// Passes AxHost the same GUID as the ClsidAttribute above; AxHost uses it to create the
        /// ActiveX instance.
        /// </summary>
        public AxXGIS_ControlPrintPreview() : 
                base("210609d6-bb9e-4245-9738-790e8ce9421f") {
            // Registers AboutBox with AxHost so the designer can offer an About action for the
            // control; AboutBox itself throws while ocx is null.
            SetAboutBoxDelegate(new AboutBoxDelegate(AboutBox));
        }
        
        /// <summary>
        /// Read-only. Browsable(false) hides it from the property grid, and Hidden stops the
        /// designer from writing it into generated code.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(100000301)]
        public virtual System.Int32 DelphiObj {
            get {
                // Any forwarding member reaches a throw like this when it is used before the
                // ActiveX object is attached or after attaching failed; the exception names the
                // member and the kind of access.
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("DelphiObj", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.DelphiObj;
            }
        }
        
        /// <summary>
        /// The control itself computes this value; the wrapper adds only the null check.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(205)]
        public virtual bool IsLastPage {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("IsLastPage", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.IsLastPage;
            }
        }
        
        /// <summary>
        /// Both accessors pass the EvvaVik.XGIS_Viewer object through unchanged, and this side
        /// keeps no copy of it.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(224)]
        public virtual EvvaVik.XGIS_Viewer GIS_Viewer {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("GIS_Viewer", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // Returns whatever object the control currently reports, which may differ from the
                // one last assigned if the control replaces it.
                return this.ocx.GIS_Viewer;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("GIS_Viewer", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.GIS_Viewer = value;
            }
        }
        
        /// <summary>
        /// Align and the bevel and border properties have no Browsable(false), so they appear in
        /// the property grid. Hidden serialization still keeps the designer from persisting them.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(225)]
        public virtual EvvaVik.XAlign Align {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Align", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Align;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Align", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Align = value;
            }
        }
        
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(206)]
        public virtual EvvaVik.XBevelCut BevelInner {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BevelInner", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BevelInner;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BevelInner", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BevelInner = value;
            }
        }
        
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(207)]
        public virtual EvvaVik.XBevelCut BevelOuter {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BevelOuter", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BevelOuter;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BevelOuter", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BevelOuter = value;
            }
        }
        
        /// <summary>
        /// Typed as EvvaVik.XBorderStyle rather than the Windows Forms BorderStyle, so values reach
        /// the control without conversion.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(208)]
        public virtual EvvaVik.XBorderStyle BorderStyle {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BorderStyle", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BorderStyle;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BorderStyle", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BorderStyle = value;
            }
        }
        
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(209)]
        public virtual bool Ctl3D {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Ctl3D", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Ctl3D;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Ctl3D", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Ctl3D = value;
            }
        }

        /// <summary>
        /// Exposed as System.Drawing.Color while the control stores an OLE color; ComAliasName
        /// records the underlying UInt32 type.
        /// </summary>
        [DispId(-501)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [System.Runtime.InteropServices.ComAliasName("System.UInt32")]
        public virtual System.Drawing.Color Color {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Color", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                // GetColorFromOleColor, inherited from AxHost, turns the OLE color into a Color;
                // the setter does the reverse with GetOleColorFromColor.
                return GetColorFromOleColor(this.ocx.Color);
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Color", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Color = GetOleColorFromColor(value);
            }
        }
        
        /// <summary>
        /// Unlike the other members, this overrides an inherited Control property, so it must keep
        /// working when no ActiveX object exists.
        /// </summary>
        [Browsable(true)]
        [DispId(-514)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override bool Enabled {
            get {
                // If ocx is missing or PropsValid() returns false, the getter falls back to the
                // value held by the base control.
                if (((this.ocx != null) 
                            && this.PropsValid())) {
                    return this.ocx.Enabled;
                }
                return base.Enabled;
            }
            set {
                // The base value is set first and in every case, so a value set before attachment
                // is kept by the host window and returned by the getter's fallback.
                base.Enabled = value;
                // Forwarded only when attached. Unlike the other setters, this one does not throw
                // when ocx is null.
                if ((this.ocx != null)) {
                    this.ocx.Enabled = value;
                }
            }
        }
        
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(210)]
        public virtual bool ParentColor {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ParentColor", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ParentColor;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ParentColor", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ParentColor = value;
            }
        }
        
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(211)]
        public virtual bool ParentCtl3D {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ParentCtl3D", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ParentCtl3D;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ParentCtl3D", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ParentCtl3D = value;
            }
        }
        
        /// <summary>
        /// Reads and writes the control's own Visible member. The Ctl prefix keeps it apart from
        /// the inherited Control.Visible, which applies to the host window.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(212)]
        public virtual bool CtlVisible {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("CtlVisible", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Visible;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("CtlVisible", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Visible = value;
            }
        }
        
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(213)]
        public virtual bool ParentBackground {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ParentBackground", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ParentBackground;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("ParentBackground", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ParentBackground = value;
            }
        }
        
        /// <summary>
        /// This public virtual declaration hides the protected Control.DoubleBuffered by name and
        /// talks to the ActiveX control instead of the host window.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(214)]
        public virtual bool DoubleBuffered {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("DoubleBuffered", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.DoubleBuffered;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("DoubleBuffered", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.DoubleBuffered = value;
            }
        }
        
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(215)]
        public virtual bool AlignDisabled {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("AlignDisabled", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AlignDisabled;
            }
        }
        
        /// <summary>
        /// The count comes from the control, and there is no setter.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(216)]
        public virtual int VisibleDockClientCount {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("VisibleDockClientCount", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.VisibleDockClientCount;
            }
        }
        
        /// <summary>
        /// Read from the ActiveX object as a 32-bit int, as ComAliasName records, rather than taken
        /// from the inherited Control.Handle.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(301)]
        [System.Runtime.InteropServices.ComAliasName("System.Int32")]
        public virtual int HWnd {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("HWnd", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.HWnd;
            }
        }
        
        /// <summary>
        /// Read-only, yet without Browsable(false), so the property grid shows it.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(303)]
        public virtual bool IsPrinter {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("IsPrinter", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.IsPrinter;
            }
        }
        
        /// <summary>
        /// Passed through with no range check here; any limits on the width are enforced by the
        /// control.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(304)]
        public virtual int BevelWidth {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BevelWidth", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BevelWidth;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BevelWidth", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BevelWidth = value;
            }
        }
        
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(305)]
        public virtual int BorderWidth {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BorderWidth", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.BorderWidth;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("BorderWidth", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.BorderWidth = value;
            }
        }
        
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(306)]
        public virtual int HelpContextId {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("HelpContextId", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.HelpContextId;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("HelpContextId", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.HelpContextId = value;
            }
        }
        
        /// <summary>
        /// The control's own tab order number, kept apart from the host window's Control.TabIndex.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(307)]
        public virtual int TabOrder {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("TabOrder", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.TabOrder;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("TabOrder", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.TabOrder = value;
            }
        }
        
        /// <summary>
        /// Like CtlVisible, this maps to the control's TabStop member and leaves the inherited
        /// Control.TabStop of the host untouched.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DispId(308)]
        public virtual bool CtlTabStop {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("CtlTabStop", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.TabStop;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("CtlTabStop", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.TabStop = value;
            }
        }
        
        /// <summary>
        /// Both arguments go to the control unchanged. The wrapper keeps no record of them, so
        /// DelphiObj reads back only what the control reports.
        /// </summary>
        public virtual void AttachDelphiObj(int _obj, bool _own) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("AttachDelphiObj", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.AttachDelphiObj(_obj, _own);
        }
        
        /// <summary>
        /// Shares its name with the Control.Resize event, which this method hides on this type. It
        /// forwards to the ActiveX control and raises no event.
        /// </summary>
        public virtual void Resize() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("Resize", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Resize();
        }
        
        /// <summary>
        /// Like Resize, this hides the inherited Paint event by name and only forwards the call.
        /// </summary>
        public virtual void Paint() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("Paint", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Paint();
        }
        
        /// <summary>
        /// _pagenumber reaches the control unchanged and its string result is returned as is. The
        /// wrapper checks the page number against nothing, including IsLastPage.
        /// </summary>
        public virtual string Preview(int _pagenumber) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("Preview", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            System.String _result = this.ocx.Preview(_pagenumber);
            return _result;
        }
        
        /// <summary>
        /// Returns nothing, so a failure in the control can reach the caller only as an exception
        /// from the COM call.
        /// </summary>
        public virtual void Print_() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("Print_", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Print_();
        }
        
        /// <summary>
        /// The int is returned exactly as the control computes it, with no mapping to Windows Forms
        /// values.
        /// </summary>
        public virtual int DrawTextBiDiModeFlagsReadingOnly() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("DrawTextBiDiModeFlagsReadingOnly", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            System.Int32 _result = this.ocx.DrawTextBiDiModeFlagsReadingOnly();
            return _result;
        }
        
        public virtual void InitiateAction() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("InitiateAction", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.InitiateAction();
        }
        
        /// <summary>
        /// Answers from the ActiveX object, not from the host window's Control.RightToLeft; the two
        /// can disagree.
        /// </summary>
        public virtual bool IsRightToLeft() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("IsRightToLeft", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            System.Boolean _result = this.ocx.IsRightToLeft();
            return _result;
        }
        
        public virtual bool UseRightToLeftReading() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("UseRightToLeftReading", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            System.Boolean _result = this.ocx.UseRightToLeftReading();
            return _result;
        }
        
        public virtual bool UseRightToLeftScrollBar() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("UseRightToLeftScrollBar", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            System.Boolean _result = this.ocx.UseRightToLeftScrollBar();
            return _result;
        }
        
        /// <summary>
        /// The flag goes straight to the control, and the wrapper keeps no copy of it.
        /// </summary>
        public virtual void SetSubComponent(bool isSubComponent) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("SetSubComponent", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.SetSubComponent(isSubComponent);
        }
        
        /// <summary>
        /// Runs through the delegate registered in the constructor as well as through direct calls.
        /// </summary>
        public virtual void AboutBox() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("AboutBox", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.AboutBox();
        }
        
        /// <summary>
        /// Relies on ocx having been set by AttachInterfaces, because the cookie connects to that
        /// object's connection point.
        /// </summary>
        protected override void CreateSink() {
            // Create a new instance of the EventMulticaster for this control
            try {
                eventMulticaster = new AxXGIS_ControlPrintPreviewEventMulticaster(this);
                // The third argument selects the connection point for
                // IXGIS_ControlPrintPreviewEvents, which eventMulticaster implements.
                cookie = new ConnectionPointCookie(this.ocx, eventMulticaster, typeof(EvvaVik.IXGIS_ControlPrintPreviewEvents));
            }
            catch (System.Exception) {
            }
        }
        
        /// <summary>
        /// Ends the connection made in CreateSink. When cookie is null, Disconnect throws and the
        /// catch absorbs it, so detaching never raises.
        /// </summary>
        protected override void DetachSink() {
            // Detach the event sink
            try {
                cookie.Disconnect();
            }
            catch (System.Exception) {
            }
        }
        
        /// <summary>
        /// GetOcx returns the underlying ActiveX object, and the cast gives the interface used by
        /// every forwarding member.
        /// </summary>
        protected override void AttachInterfaces() {
            // Attaches to the outer world
            try {
                // If the cast throws, the exception is dropped and ocx keeps its previous value,
                // null on the first attach, so later members throw InvalidActiveXStateException.
                ocx = ((EvvaVik.IXGIS_ControlPrintPreview)(this.GetOcx()));
            }
            catch (System.Exception) {
            }
        }
    }
    
    /// <summary>
    ///Event multicaster class for AxXGIS_ControlPrintPreview
    ///</summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class AxXGIS_ControlPrintPreviewEventMulticaster : EvvaVik.IXGIS_ControlPrintPreviewEvents {
        
        /// <summary>
        /// The wrapper that created this sink. It is set once in the constructor, and the class
        /// body declares nothing else.
        /// </summary>
        AxXGIS_ControlPrintPreview parent;
        
        /// <summary>
        /// Called only from CreateSink in the code here, with the wrapper passing itself.
        /// </summary>
        public AxXGIS_ControlPrintPreviewEventMulticaster(AxXGIS_ControlPrintPreview parent) {
            this.parent = parent;
        }
    }
    
    /// <summary>
    /// Wrapper for the EvvaVik viewer window. It derives from Control, not AxHost, since Mono's
    /// AxHost cannot host ActiveX on Linux; it creates an XGIS_Viewer and forwards to it.
    /// </summary>
    [DesignTimeVisible(true)]
    public class AxXGIS_ViewerWnd : Control, ISupportInitialize {
        
        /// <summary>
        /// Created together with the wrapper, so it is never null and the members below forward
        /// without state checks.
        /// </summary>
        private EvvaVik.XGIS_Viewer ocx = new EvvaVik.XGIS_Viewer();
        
        /// <summary>
        /// Set by the designer's code from the form's resources; nothing reads it.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public AxHost.State OcxState { get; set; }
        
        /// <summary>
        /// Has no setter and is hidden from both the property grid and designer serialization. It
        /// returns the list object that the viewer's Items provides.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual System.Collections.Generic.List<EvvaVik.IXGIS_LayerVector> Items {
            get {
                return this.ocx.Items;
            }
        }
        
        /// <summary>
        /// path reaches the viewer unchanged. The wrapper does no null or file check of its own, so
        /// such handling rests with the viewer.
        /// </summary>
        public virtual void Open(string path) {
            this.ocx.Open(path);
        }
        
        /// <summary>
        /// The layer is handed to the viewer directly, with no duplicate or null check here.
        /// </summary>
        public virtual void Add(EvvaVik.IXGIS_LayerVector layer) {
            this.ocx.Add(layer);
        }
        
        /// <summary>
        /// Forwards to the viewer and returns nothing, so the caller sees no resulting extent.
        /// </summary>
        public virtual void FullExtent() {
            this.ocx.FullExtent();
        }
        
        /// <summary>
        /// Part of ISupportInitialize, which designer code calls before setting properties such as
        /// OcxState. It is empty, so each setting applies immediately.
        /// </summary>
        public virtual void BeginInit() {
        }
        
        /// <summary>
        /// Pairs with BeginInit; with no deferred work there is nothing to complete.
        /// </summary>
        public virtual void EndInit() {
        }
    }
}
