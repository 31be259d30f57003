/*
 * Declares the COM interop surface of a report designer control and suppresses missing XML
 * documentation warnings for its public members. The control's calls go through the dual
 * interfaces and the coclass, whose extern members the runtime forwards to the COM object by
 * DispId. Events travel the other way through the dispatch-only event interface into a sink
 * helper. The sink helper passes each event to a delegate field when one is assigned. The enums
 * and delegate types give the parameter and return types these calls use.
 */
#pragma warning disable 1591

namespace CRDESIGNERCTRLLib11_5 {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// Receives events from the COM object through the event interface and forwards each to its
    /// matching public delegate field. An event with no delegate assigned is ignored.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class _ICRDesignerCtrlEvents_SinkHelper : _ICRDesignerCtrlEvents {
        
        public _ICRDesignerCtrlEvents_ChangedEventHandler m_ChangedDelegate;
        
        public _ICRDesignerCtrlEvents_ShowHelpEventHandler m_ShowHelpDelegate;
        
        public _ICRDesignerCtrlEvents_RequestDataSourcesEventHandler m_RequestDataSourcesDelegate;
        
        /// <summary>
        /// Set to zero by the constructor and never changed by this class afterwards.
        /// </summary>
        public int m_dwCookie;
        
        public void Changed() {
            // With no handler attached, the event returns quietly instead of throwing a
            // NullReferenceException.
            if ((this.m_ChangedDelegate != null)) {
                this.m_ChangedDelegate();
            }
        }
        
        public void ShowHelp(string keyword) {
            if ((this.m_ShowHelpDelegate != null)) {
                this.m_ShowHelpDelegate(keyword);
            }
        }
        
        /// <summary>
        /// The result is passed by ref so a handler can fill it and the value goes back to the COM
        /// caller. Without a handler, result is left as the caller passed it.
        /// </summary>
        public void RequestDataSources(CRDataSourceType type, ref object result) {
            if ((this.m_RequestDataSourcesDelegate != null)) {
                this.m_RequestDataSourcesDelegate(type, ref result);
            }
        }
        
        /// <summary>
        /// Internal, so only this assembly can create instances. Each helper starts with no
        /// handlers and a zero cookie.
        /// </summary>
        internal _ICRDesignerCtrlEvents_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_ChangedDelegate = null;
            this.m_ShowHelpDelegate = null;
            this.m_RequestDataSourcesDelegate = null;
        }
    }
    
    [ComSourceInterfacesAttribute("CRDESIGNERCTRLLib11_5._ICRDesignerCtrlEvents\0\0")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    [GuidAttribute("AE76986B-9EA9-49EF-9882-BE3B48E042ED")]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FCanCreate)]
    [ComImportAttribute()]
    public partial class CRDesignerCtrl11_5Class : ICRDesignerCtrl2, CRDesignerCtrl11_5, _ICRDesignerCtrlEvents_Event {
        
        /// <summary>
        /// The extern InternalCall members have no managed body; the runtime forwards each call to
        /// the COM object. The report name is marshalled as a BSTR, and DispId 15 matches
        /// SaveReport in both interfaces.
        /// </summary>
        [DispIdAttribute(15)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SaveReport([In] [MarshalAs(UnmanagedType.BStr)] string reportName);
        
        /// <summary>
        /// The result is marshalled as a raw IUnknown, so callers must cast it to the interface
        /// they expect.
        /// </summary>
        [DispIdAttribute(19)]
        [return: MarshalAsAttribute(UnmanagedType.IUnknown)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern object CreateApplication();
        
        /// <summary>
        /// The id picks a button from CRToolbarButtonId, and newVal is the flag sent with it.
        /// </summary>
        [DispIdAttribute(20)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void ShowToolbarButton([In] CRToolbarButtonId id, [In] bool newVal);
    }
    
    /// <summary>
    /// These are the values of the ConvertDateTimeType property (DispId 6).
    /// </summary>
    [GuidAttribute("0BAC577F-44C9-11D1-ABEC-00A0C9274B91")]
    public enum CRConvertDateTimeType {
        crConvertDateTimeToString = 0,
        crConvertDateTimeToDate = 1,
        crKeepDateTimeType = 2,
    }
    
    /// <summary>
    /// Numbering starts at 1, so default(CRDataSourceType), which is 0, names no member. This type
    /// is passed as the first argument of RequestDataSources.
    /// </summary>
    public enum CRDataSourceType {
        DataADODotNet = 1,
        DataWebSphere = 2,
    }
    
    /// <summary>
    /// The delegates are hidden from COM, and each signature mirrors one method of the event
    /// interface for use by the sink helper.
    /// </summary>
    [ComVisible(false)]
    public delegate void _ICRDesignerCtrlEvents_ChangedEventHandler();
    
    [ComVisible(false)]
    public delegate void _ICRDesignerCtrlEvents_ShowHelpEventHandler([MarshalAsAttribute(UnmanagedType.BStr)] string keyword);
    
    /// <summary>
    /// The result is marshalled as a VARIANT, and ref lets a handler's value flow back to the
    /// control.
    /// </summary>
    [ComVisible(false)]
    public delegate void _ICRDesignerCtrlEvents_RequestDataSourcesEventHandler(CRDataSourceType type, [MarshalAsAttribute(UnmanagedType.Struct)] ref object result);
    
    /// <summary>
    /// The base dual interface holds only SaveReport and CreateApplication, with the same DispIds
    /// that ICRDesignerCtrl2 uses for them.
    /// </summary>
    [GuidAttribute("F8A2F63F-BF23-4B42-928C-CCB4545286D6")]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImportAttribute()]
    public interface ICRDesignerCtrl {
        
        [DispIdAttribute(15)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SaveReport([In] [MarshalAs(UnmanagedType.BStr)] string reportName);
        
        [DispIdAttribute(19)]
        [return: MarshalAsAttribute(UnmanagedType.IUnknown)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object CreateApplication();
    }
    
    /// <summary>
    /// Ids run from 0 to 19 with no gaps and are passed to ShowToolbarButton.
    /// </summary>
    [GuidAttribute("F860C48E-BB8C-4C5E-9C7B-D19565FE673C")]
    public enum CRToolbarButtonId {
        crTBViewDataSource = 0,
        crTBSelectExpert = 1,
        crTBGroupSortExpert = 2,
        crTBRecordSortExpert = 3,
        crTBFormat = 4,
        crTBSaveReport = 5,
        crTBZoom = 6,
        crTBInsertSummary = 7,
        crTBInsertGroup = 8,
        crTBInsertSubreport = 9,
        crTBInsertChart = 10,
        crTBInsertPicture = 11,
        crTBUndo = 12,
        crTBRedo = 13,
        crTBBold = 14,
        crTBItalic = 15,
        crTBUnderline = 16,
        crTBLeftAlign = 17,
        crTBCenterAlign = 18,
        crTBRightALign = 19,
    }
    
    /// <summary>
    /// For a COM import interface, member order sets the vtable slot order. Reordering or removing
    /// members would send calls to the wrong slots. SaveReport and CreateApplication are redeclared
    /// at their DispId positions because inherited members are not part of this interface's vtable.
    /// </summary>
    [GuidAttribute("79326D2A-655F-4BE2-8B10-62CAFEDDAD18")]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImportAttribute()]
    public interface ICRDesignerCtrl2 : ICRDesignerCtrl {
        
        [DispIdAttribute(1)]
        bool DisplayFieldView { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(2)]
        bool DisplayToolbar { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(3)]
        bool UseIndexForSpeed { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(4)]
        bool TranslateDosStrings { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(5)]
        bool TranslateDosMemos { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(6)]
        CRConvertDateTimeType ConvertDateTimeType { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(7)]
        bool ConvertNullFieldToDefault { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(8)]
        bool CaseInsensitiveSQLData { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(9)]
        bool VerifyOnEveryPrint { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(10)]
        bool DisplayRulers { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(11)]
        bool DisplayHiddenSections { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(12)]
        bool EnableSnapToGrid { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(13)]
        bool DisplayGrid { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        /// <summary>
        /// GridSize is the only float property here; all the other settings on DispIds 1 to 18 are
        /// bool, object or enum.
        /// </summary>
        [DispIdAttribute(14)]
        float GridSize { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(15)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SaveReport([In] [MarshalAs(UnmanagedType.BStr)] string reportName);
        
        /// <summary>
        /// This property has a getter only, so it can be read but not set through this interface.
        /// </summary>
        [DispIdAttribute(16)]
        object ReportInfoStream { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        
        [DispIdAttribute(17)]
        object ReportObject { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(18)]
        bool EnableHelp { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(19)]
        [return: MarshalAsAttribute(UnmanagedType.IUnknown)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object CreateApplication();
        
        [DispIdAttribute(20)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ShowToolbarButton([In] CRToolbarButtonId id, [In] bool newVal);
    }
    
    /// <summary>
    /// The interface is dispatch-only, so the control raises events through IDispatch.Invoke with
    /// DispIds 1 to 3, which map to the sink helper's methods of the same names.
    /// </summary>
    [TypeLibTypeAttribute(TypeLibTypeFlags.FDispatchable)]
    [GuidAttribute("8D8A5F8C-DEEC-41B2-BDB6-EC3A370A502C")]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [ComImportAttribute()]
    public interface _ICRDesignerCtrlEvents {
        
        [DispIdAttribute(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Changed();
        
        [DispIdAttribute(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ShowHelp([MarshalAsAttribute(UnmanagedType.BStr)] string keyword);
        
        /// <summary>
        /// The ref VARIANT result is an output that the handler fills with the data sources for the
        /// requested type.
        /// </summary>
        [DispIdAttribute(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RequestDataSources(CRDataSourceType type, [MarshalAsAttribute(UnmanagedType.Struct)] ref object result);
    }
}
