/*
 * Hosts a COM designer control in Windows Forms through AxHost and exposes its members as .NET
 * properties, methods and events. Each property and method first checks the ocx field and throws
 * InvalidActiveXStateException while it is null. Once AttachInterfaces has filled ocx by casting
 * the created control to ICRDesignerCtrl2, they forward the call unchanged. CreateSink connects an
 * event multicaster to the control's _ICRDesignerCtrlEvents connection point, and DetachSink
 * disconnects it through the saved cookie. The internal Raise methods pass notifications on to the
 * Changed, ShowHelp and RequestDataSources events, whose argument classes are declared at the end.
 */
namespace AxCRDESIGNERCTRLLib11_5 {
	using System;
	using System.Runtime.InteropServices;
	using System.ComponentModel;
	using System.Drawing.Design;
	using System.Windows.Forms;
	using System.Runtime.CompilerServices;

	/// <summary>
	/// The CLSID in this attribute is the same GUID the constructor passes to AxHost, so both
	/// describe the one COM class this wrapper hosts.
	/// </summary>
	[System.Windows.Forms.AxHost.ClsidAttribute("{ae76986b-9ea9-49ef-9882-be3b48e042ed}")]
	[System.ComponentModel.DefaultEvent("Changed")]
	[System.ComponentModel.DesignTimeVisible(true)]
	public class AxCRDesignerCtrl11_5 : System.Windows.Forms.AxHost {
		/// <summary>
		/// Typed view of the hosted control, null until AttachInterfaces succeeds; every public
		/// member below reads it and refuses to run while it is null.
		/// </summary>
		private CRDESIGNERCTRLLib11_5.ICRDesignerCtrl2 ocx;
		/// <summary>
		/// Receiver for the control's COM events, built in CreateSink with a reference back to this
		/// wrapper.
		/// </summary>
		private AxCRDesignerCtrl11_5EventMulticaster eventMulticaster;
		/// <summary>
		/// Kept so DetachSink can disconnect the same connection point that CreateSink registered.
		/// </summary>
		private AxHost.ConnectionPointCookie cookie;
		/// <summary>
		/// Passes the class GUID without braces; AxHost uses it to create the COM control later, so
		/// ocx is still null when this constructor returns.
		/// </summary>
		public AxCRDesignerCtrl11_5() : base("ae76986b-9ea9-49ef-9882-be3b48e042ed") {}
		/// <summary>
		/// Each property below pairs a DispId, which names the COM dispatch member, with
		/// DesignerSerializationVisibility.Hidden, so the forms designer writes no assignment for
		/// it into generated code.
		/// </summary>
		[DispId(1)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool DisplayFieldView {
			get {
				// Reading the property before the control exists, for example right after
				// construction, throws with kind PropertyGet instead of a NullReferenceException;
				// the setter reports PropertySet the same way.
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("DisplayFieldView", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.DisplayFieldView;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("DisplayFieldView", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				// The value goes straight to the control; this wrapper keeps no copy, so a later
				// get returns whatever the control reports.
				ocx.DisplayFieldView = value;
			}
		}
		[DispId(2)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool DisplayToolbar {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("DisplayToolbar", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.DisplayToolbar;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("DisplayToolbar", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.DisplayToolbar = value;
			}
		}
		[DispId(3)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool UseIndexForSpeed {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("UseIndexForSpeed", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.UseIndexForSpeed;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("UseIndexForSpeed", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.UseIndexForSpeed = value;
			}
		}
		[DispId(4)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool TranslateDosStrings {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("TranslateDosStrings", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.TranslateDosStrings;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("TranslateDosStrings", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.TranslateDosStrings = value;
			}
		}
		[DispId(5)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool TranslateDosMemos {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("TranslateDosMemos", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.TranslateDosMemos;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("TranslateDosMemos", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.TranslateDosMemos = value;
			}
		}
		[DispId(6)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual CRDESIGNERCTRLLib11_5.CRConvertDateTimeType ConvertDateTimeType {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("ConvertDateTimeType", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.ConvertDateTimeType;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("ConvertDateTimeType", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.ConvertDateTimeType = value;
			}
		}
		[DispId(7)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool ConvertNullFieldToDefault {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("ConvertNullFieldToDefault", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.ConvertNullFieldToDefault;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("ConvertNullFieldToDefault", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.ConvertNullFieldToDefault = value;
			}
		}
		[DispId(8)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool CaseInsensitiveSQLData {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("CaseInsensitiveSQLData", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.CaseInsensitiveSQLData;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("CaseInsensitiveSQLData", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.CaseInsensitiveSQLData = value;
			}
		}
		[DispId(9)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool VerifyOnEveryPrint {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("VerifyOnEveryPrint", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.VerifyOnEveryPrint;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("VerifyOnEveryPrint", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.VerifyOnEveryPrint = value;
			}
		}
		[DispId(10)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool DisplayRulers {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("DisplayRulers", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.DisplayRulers;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("DisplayRulers", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.DisplayRulers = value;
			}
		}
		[DispId(12)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool EnableSnapToGrid {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("EnableSnapToGrid", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.EnableSnapToGrid;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("EnableSnapToGrid", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.EnableSnapToGrid = value;
			}
		}
		[DispId(13)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool DisplayGrid {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("DisplayGrid", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.DisplayGrid;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("DisplayGrid", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.DisplayGrid = value;
			}
		}
		[DispId(14)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual float GridSize {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("GridSize", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.GridSize;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("GridSize", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.GridSize = value;
			}
		}
		/// <summary>
		/// DispId 11 is declared after 14, so ids do not follow declaration order; match members to
		/// the COM interface by id, not by position.
		/// </summary>
		[DispId(11)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool DisplayHiddenSections {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("DisplayHiddenSections", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.DisplayHiddenSections;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("DisplayHiddenSections", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.DisplayHiddenSections = value;
			}
		}
		/// <summary>
		/// Browsable(false) keeps this out of the property grid, and with no setter the wrapper
		/// only reads the stream object the control returns.
		/// </summary>
		[DispId(16)]
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual object ReportInfoStream {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("ReportInfoStream", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.ReportInfoStream;
			}
		}
		[DispId(17)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual object ReportObject {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("ReportObject", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.ReportObject;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("ReportObject", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.ReportObject = value;
			}
		}
		[DispId(18)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool EnableHelp {
			get {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("EnableHelp", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
				return ocx.EnableHelp;
			}
			set {
				if ((ocx == null))
					throw new AxHost.InvalidActiveXStateException("EnableHelp", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
				ocx.EnableHelp = value;
			}
		}
		/// <summary>
		/// Changed is the class's DefaultEvent, the one a designer picks first for this control.
		/// </summary>
		public event System.EventHandler Changed;
		public event _ICRDesignerCtrlEvents_ShowHelpEventHandler ShowHelp;
		public event _ICRDesignerCtrlEvents_RequestDataSourcesEventHandler RequestDataSources;
		/// <summary>
		/// The name string is forwarded as given, and null is not checked here; any failure to save
		/// surfaces from the COM call.
		/// </summary>
		public virtual void SaveReport(string reportName) {
			if ((ocx == null))
				throw new AxHost.InvalidActiveXStateException("SaveReport", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
			ocx.SaveReport(reportName);
		}
		public virtual object CreateApplication() {
			if ((ocx == null))
				throw new AxHost.InvalidActiveXStateException("CreateApplication", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
			// The result is returned as a plain object and is not cast to any interface here.
			object ret = ocx.CreateApplication();
			return ret;
		}
		/// <summary>
		/// Shows or hides the toolbar button identified by id according to newVal, with both values
		/// forwarded unchanged.
		/// </summary>
		public virtual void ShowToolbarButton(CRDESIGNERCTRLLib11_5.CRToolbarButtonId id, bool newVal) {
			if ((ocx == null))
				throw new AxHost.InvalidActiveXStateException("ShowToolbarButton", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
			ocx.ShowToolbarButton(id, newVal);
		}
		/// <summary>
		/// If building the multicaster or the cookie throws, the exception is discarded and no
		/// events arrive, while the wrapper otherwise keeps working.
		/// </summary>
		protected override void CreateSink() {
			try {
				eventMulticaster = new AxCRDesignerCtrl11_5EventMulticaster(this);
				// Registers the multicaster as the sink for the _ICRDesignerCtrlEvents interface
				// on ocx; the returned cookie is what allows the connection to be undone.
				cookie = new System.Windows.Forms.AxHost.ConnectionPointCookie(ocx, eventMulticaster, typeof(CRDESIGNERCTRLLib11_5._ICRDesignerCtrlEvents));
			}
			catch (System.Exception) {
			}
			finally {
			}
		}
		protected override void DetachSink() {
			try {
				// If CreateSink never set cookie, this call throws and the catch below discards
				// the exception, so detaching never fails outward.
				cookie.Disconnect();
			}
			catch (System.Exception) {
			}
			finally {
			}
		}
		protected override void AttachInterfaces() {
			try {
				// A failed cast or a failed GetOcx leaves ocx null, because the exception is
				// discarded, and every member then throws InvalidActiveXStateException.
				ocx = ((CRDESIGNERCTRLLib11_5.ICRDesignerCtrl2)(GetOcx()));
			}
			catch (System.Exception) {
			}
			finally {
			}
		}
		/// <summary>
		/// Invokes Changed only when at least one handler is attached, so raising with no
		/// subscribers does nothing.
		/// </summary>
		internal void RaiseOnChanged(object sender, EventArgs e) {
			if ((Changed != null)) {
				Changed(sender, e);
			}
		}
		/// <summary>
		/// The same event-args object reaches every ShowHelp handler, so a change one handler makes
		/// to it is seen by the next.
		/// </summary>
		internal void RaiseOnShowHelp(object sender, _ICRDesignerCtrlEvents_ShowHelpEvent e) {
			if ((ShowHelp != null)) {
				ShowHelp(sender, e);
			}
		}
		/// <summary>
		/// Handlers receive the args object by reference, so a value they put into its result field
		/// stays on that object after this returns.
		/// </summary>
		internal void RaiseOnRequestDataSources(object sender, _ICRDesignerCtrlEvents_RequestDataSourcesEvent e) {
			if ((RequestDataSources != null)) {
				RequestDataSources(sender, e);
			}
		}
	}
	/// <summary>
	/// Delegate types for the two events that carry data, each taking the sender and the matching
	/// argument class below.
	/// </summary>
	public delegate void _ICRDesignerCtrlEvents_ShowHelpEventHandler(object sender, _ICRDesignerCtrlEvents_ShowHelpEvent e);
	public delegate void _ICRDesignerCtrlEvents_RequestDataSourcesEventHandler(object sender, _ICRDesignerCtrlEvents_RequestDataSourcesEvent e);
	/// <summary>
	/// Holds the keyword for a ShowHelp event in a public field the constructor copies without
	/// checks.
	/// </summary>
	public class _ICRDesignerCtrlEvents_ShowHelpEvent {
		public string keyword;
		public _ICRDesignerCtrlEvents_ShowHelpEvent(string keyword) {
			this.keyword = keyword;
		}
	}
	/// <summary>
	/// Carries the requested data-source type and a result object, both public mutable fields that
	/// the constructor sets exactly as given.
	/// </summary>
	public class _ICRDesignerCtrlEvents_RequestDataSourcesEvent {
		public CRDESIGNERCTRLLib11_5.CRDataSourceType type;
		public object result;
		public _ICRDesignerCtrlEvents_RequestDataSourcesEvent(CRDESIGNERCTRLLib11_5.CRDataSourceType type, object result) {
			this.type = type;
			this.result = result;
		}
	}
}
