/*
 * Declares the .NET side of a COM control: a coclass interface that "new" turns into a
 * CRDesignerCtrl11_5Class instance, an event interface whose handler additions and removals the
 * ComEventInterface attribute sends through _ICRDesignerCtrlEvents_EventProvider, and the class's
 * properties and events. The class members have no managed bodies: they are extern with
 * InternalCall accessors, so the runtime carries each get, set, add and remove to the COM object.
 * DispId gives each property its dispatch number.
 */
namespace CRDESIGNERCTRLLib11_5 {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// The coclass interface: creating it creates CRDesignerCtrl11_5Class.
    /// </summary>
    [CoClass(typeof(CRDesignerCtrl11_5Class))]
    [GuidAttribute("79326D2A-655F-4BE2-8B10-62CAFEDDAD18")]
    [ComImportAttribute()]
    public interface CRDesignerCtrl11_5 : ICRDesignerCtrl2, _ICRDesignerCtrlEvents_Event {
    }
    
    /// <summary>
    /// The control's events as .NET events; adding or removing a handler goes through
    /// _ICRDesignerCtrlEvents_EventProvider.
    /// </summary>
    [ComEventInterface(typeof(_ICRDesignerCtrlEvents), typeof(_ICRDesignerCtrlEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ComVisible(false)]
    public interface _ICRDesignerCtrlEvents_Event {
        
        event _ICRDesignerCtrlEvents_ChangedEventHandler Changed;
        
        event _ICRDesignerCtrlEvents_ShowHelpEventHandler ShowHelp;
        
        event _ICRDesignerCtrlEvents_RequestDataSourcesEventHandler RequestDataSources;
    }
    
    public partial class CRDesignerCtrl11_5Class {
        
        /// <summary>
        /// Apart from the enum, float and object properties further down, the settings in this
        /// class are booleans that can be read and written.
        /// </summary>
        [DispIdAttribute(1)]
        public virtual extern bool DisplayFieldView { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(2)]
        public virtual extern bool DisplayToolbar { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(3)]
        public virtual extern bool UseIndexForSpeed { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(4)]
        public virtual extern bool TranslateDosStrings { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(5)]
        public virtual extern bool TranslateDosMemos { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        /// <summary>
        /// Unlike the boolean switches around it, this setting takes a CRConvertDateTimeType value.
        /// </summary>
        [DispIdAttribute(6)]
        public virtual extern CRConvertDateTimeType ConvertDateTimeType { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(7)]
        public virtual extern bool ConvertNullFieldToDefault { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(8)]
        public virtual extern bool CaseInsensitiveSQLData { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(9)]
        public virtual extern bool VerifyOnEveryPrint { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(10)]
        public virtual extern bool DisplayRulers { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(11)]
        public virtual extern bool DisplayHiddenSections { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(12)]
        public virtual extern bool EnableSnapToGrid { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(13)]
        public virtual extern bool DisplayGrid { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        /// <summary>
        /// GridSize is the only float in this class.
        /// </summary>
        [DispIdAttribute(14)]
        public virtual extern float GridSize { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        /// <summary>
        /// ReportInfoStream has a getter only, so it cannot be assigned from .NET, and its value
        /// comes back as a plain object whose real type the caller must know.
        /// </summary>
        [DispIdAttribute(16)]
        public virtual extern object ReportInfoStream { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        
        /// <summary>
        /// ReportObject is readable and writable and typed as object, so the compiler accepts any
        /// value, and whether the COM object takes it is known only at run time.
        /// </summary>
        [DispIdAttribute(17)]
        public virtual extern object ReportObject { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        [DispIdAttribute(18)]
        public virtual extern bool EnableHelp { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] set; }
        
        /// <summary>
        /// These extern events are the class's side of Changed, ShowHelp and RequestDataSources
        /// declared on _ICRDesignerCtrlEvents_Event.
        /// </summary>
        public virtual extern event _ICRDesignerCtrlEvents_ChangedEventHandler Changed;
        
        public virtual extern event _ICRDesignerCtrlEvents_ShowHelpEventHandler ShowHelp;
        
        public virtual extern event _ICRDesignerCtrlEvents_RequestDataSourcesEventHandler RequestDataSources;
    }
}
