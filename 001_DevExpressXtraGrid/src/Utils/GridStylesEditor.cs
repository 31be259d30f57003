/*
 * Drop-down property editor for a grid view's hashtable of style names. It opens a
 * GridStylesEditorForm over that table and the grid control's full style set. If the form reports
 * a change, it writes every listed row's value back into the same hashtable and re-lays out the
 * view. The same Hashtable instance is returned, so the edit happens in place.
 */
using System;
using System.Windows.Forms.Design;
using DevExpress.XtraGrid.Views.Grid;

namespace DevExpress.XtraGrid.Utils {
    public class GridStylesEditor : System.Drawing.Design.UITypeEditor {
    /// <summary>
    /// Kept on the instance because the form closes the drop-down through it when Return or Escape
    /// is pressed.
    /// </summary>
    internal IWindowsFormsEditorService edSvc = null;
		GridView editingGridView;
        public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, IServiceProvider provider, object value) {
			if (context == null || context.Instance == null || provider == null) return value;
            edSvc = (IWindowsFormsEditorService)provider.GetService(typeof(IWindowsFormsEditorService));
            if (edSvc == null) return value;
			editingGridView = (GridView)context.Instance;
			GridStylesEditorForm selector = new GridStylesEditorForm(this, (System.Collections.Hashtable)value, editingGridView.GridControl.Styles);
			edSvc.DropDownControl(selector);
			if(selector.valueChanged) {
				for(int i = 0; i < selector.listBox1.Items.Count; i++) {
					string name = (string)selector.listBox1.Items[i];
					((System.Collections.Hashtable)value)[name] = selector.listBox1.Values[i];
				}
				editingGridView.LayoutChanged();
			}
			selector.Dispose();
            return value;
        }
        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context) {
			if(context != null && context.Instance != null) return System.Drawing.Design.UITypeEditorEditStyle.DropDown;
            return base.GetEditStyle (context);
        }
		public void OnStyleChanged() {
			editingGridView.LayoutChanged();
		}
		void SaveChanges(object sender, EventArgs e, bool bNeedSave) {
			edSvc.CloseDropDown();
        }
 	}
}
