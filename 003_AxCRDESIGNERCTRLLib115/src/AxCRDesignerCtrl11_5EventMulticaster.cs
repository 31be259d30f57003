/*
 * Receives the designer control's COM event callbacks and forwards each to the owning wrapper's
 * Raise methods, with the wrapper as sender and the callback arguments wrapped in event-argument
 * objects.
 */
namespace AxCRDESIGNERCTRLLib11_5 {
	[System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
	public  class AxCRDesignerCtrl11_5EventMulticaster : CRDESIGNERCTRLLib11_5._ICRDesignerCtrlEvents {
		
		private AxCRDesignerCtrl11_5 parent;
		
		public AxCRDesignerCtrl11_5EventMulticaster(AxCRDesignerCtrl11_5 parent) {
			this.parent = parent;
		}
		public virtual void Changed() {
			System.EventArgs e =  new System.EventArgs();
			parent.RaiseOnChanged(parent, e);
		}
		public virtual void ShowHelp(string keyword) {
			_ICRDesignerCtrlEvents_ShowHelpEvent e =  new _ICRDesignerCtrlEvents_ShowHelpEvent(keyword);
			parent.RaiseOnShowHelp(parent, e);
		}
		public virtual void RequestDataSources(CRDESIGNERCTRLLib11_5.CRDataSourceType type, ref object result) {
			_ICRDesignerCtrlEvents_RequestDataSourcesEvent e =  new _ICRDesignerCtrlEvents_RequestDataSourcesEvent(type, result);
			parent.RaiseOnRequestDataSources(parent, e);
			// Copies e.result back into the ref parameter, so the COM caller gets whatever value a
			// handler left there.
			result = e.result;
		}
	}
}
