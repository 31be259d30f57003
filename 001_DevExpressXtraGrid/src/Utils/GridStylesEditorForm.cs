/*
 * A drop-down panel that shows a view's style table as a two-column grid. An owner-drawn, sorted
 * list box paints each key as a caption on the left and its value on the right. A single combo box
 * holding every known style name is moved over the selected row's value area to edit it. Items and
 * the parallel Values list share indexes. Typed text goes into Values and sets the form's
 * valueChanged, which the editor reads after the drop-down closes.
 */
using System;

using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;


using DevExpress.Utils;

namespace DevExpress.XtraGrid.Utils {
    [ToolboxItem(false)]
    public class GridStylesEditorForm : Panel {
		[ToolboxItem(false)]
        public class Inspector : ListBox {
            /// <summary>
            /// X offset in pixels that splits the caption column from the value column; the setter
            /// clamps it to 10..Width, and a resize resets it to half the client width.
            /// </summary>
            int sizerPos;
            /// <summary>
            /// editingRow and prevTopIndex record where the combo was last placed; -1 means hidden,
            /// so the next CheckEditorPos places it again.
            /// </summary>
            int editingRow;
            int prevTopIndex;
            /// <summary>
            /// True while ShowEditor loads the combo text, so the TextChanged this raises is not
            /// stored as a user edit.
            /// </summary>
            bool internalChanges;
            
            public ComboBox ComboEditor;
			public ArrayList Values;
            int CalcItemHeight() {
				Graphics gr = this.CreateGraphics();
                // Uses the height of a sample with an ascender and a descender, plus 4 pixels;
                // rows are never shorter than the combo, so the combo fits over a row.
                int fontHeight = Convert.ToInt32(gr.MeasureString("Wg", this.Font, 100).Height) + 4;
				gr.Dispose();
                return Math.Max(ComboEditor.Height, fontHeight);
            }
            protected override bool ProcessDialogKey(Keys keyData) {
				// Delete outside the combo blanks it, and the resulting TextChanged stores an
				// empty string for the selected row.
				if( keyData == Keys.Delete && !ComboEditor.Focused ) {
					ComboEditor.SelectedIndex = -1;
					ComboEditor.Text = "";
					return true;
				}
                // Consuming Return or Escape here keeps the key from the form's handler, so the
                // first press only leaves the combo and the next one closes the drop-down.
                if((keyData == Keys.Return || keyData == Keys.Escape) && ComboEditor.Focused) {
                    this.Focus();
                    return true;
                }
                return base.ProcessDialogKey(keyData);
            }
            public Inspector(Font font) {
                this.Font = font;
				this.editingRow = -1;
				this.prevTopIndex = -1;
				this.internalChanges = false;
                this.Sorted = true;
				this.Values = new ArrayList();
                this.sizerPos = 150;
                ComboEditor = new ComboBox();
                ComboEditor.Visible = false;
                ComboEditor.Sorted = true;
                ComboEditor.Font = this.Font;
                this.Controls.Add(ComboEditor);
                ItemHeight = CalcItemHeight();
				ComboEditor.TextChanged += new EventHandler(comboEditor_TextChanged);
            }
            public int SizerPos { get { return sizerPos; } set {
                if(value > this.Width) value = this.Width;
                if(value < 10) value = 10;
                if(value != SizerPos) {
                    sizerPos = value;
                    this.Refresh();
                }
            } }
            public Rectangle GetCaptionRectangle(int index) { 
                Rectangle r = GetItemRectangle(index);
                // With width 176 and SizerPos 88, the caption spans 0..88 and the value rectangle
                // starts at 88 with width ClientSize.Width - 88.
                r.Width = Math.Min(SizerPos, this.Width);
                return r; 
            }
            public Rectangle GetValueRectangle(int index) { 
                Rectangle r = GetCaptionRectangle(index);
                r.X = r.Right;
                r.Width = this.ClientSize.Width - SizerPos;
                return r; 
            }
            public void CheckEditorPos() {
                // No repositioning when the combo already covers the selected row and the list has
                // not scrolled since it was placed.
                if(this.SelectedIndex == editingRow && prevTopIndex == TopIndex) return;
                ShowEditor(true);
            }
            public void ShowEditor(bool byPaint) {
                HideEditor(byPaint);
                if(this.SelectedIndex == -1) return;
                Rectangle r = GetValueRectangle(this.SelectedIndex);
                try {
					this.internalChanges = true;
					ComboEditor.Text = this.Values[this.SelectedIndex].ToString();
                }finally { this.internalChanges = false; }
                // Recording TopIndex lets CheckEditorPos detect a scroll, after which the combo
                // must move with its row.
                this.prevTopIndex = TopIndex;
                ComboEditor.Bounds = r;
                ComboEditor.Visible = true;
                editingRow = this.SelectedIndex;
            }
            public void HideEditor(bool byPaint) {
                editingRow = -1;
                this.prevTopIndex = -1;
                if(ComboEditor == null) return;
                if(ComboEditor.Visible) {
                    ComboEditor.Visible = false;
                    if(byPaint) {
						// Invalidates the whole value column, using row 0's X and width over the
						// full client height, so the area under the hidden combo is repainted
						// wherever it was.
						Rectangle r = GetValueRectangle(0);
						r.Y = this.ClientRectangle.Y;
						r.Height = this.ClientRectangle.Height;
						this.Invalidate(r);
                    }
                }
            }
            protected void comboEditor_TextChanged(object sender, EventArgs e) {
                if(this.internalChanges) return;
                if(this.SelectedIndex != -1) {
                    SetValue(this.SelectedIndex, ComboEditor.Text);
                }
            }
            protected void SetValue(int index, string text) {
				// Writes only when the text differs from the stored value, and a null stored value
				// always counts as different; the cast requires the list to sit directly in a
				// GridStylesEditorForm.
				if( !(this.Values[index] != null && this.Values[index].Equals(text)) ) {
					this.Values[index] = text;
					((GridStylesEditorForm)this.Parent).valueChanged = true;
				}
				
            }
            /// <summary>
            /// Left empty because OnDrawItem fills each row's caption and value areas itself.
            /// </summary>
            protected override void OnPaintBackground(PaintEventArgs pevent) { }
            protected override void OnSelectedIndexChanged(EventArgs e) {
                ShowEditor(false); 
            }
            protected override void OnResize(EventArgs e) {
                HideEditor(false);
                // Hides the combo and resets the split, e.g. a width of 176 gives 88; the next
                // selection change or focused repaint shows the combo again.
                sizerPos = this.ClientSize.Width / 2;
                this.Invalidate(this.Bounds);
            }
            protected override void OnDrawItem(DrawItemEventArgs e) {
                Graphics gr = e.Graphics;
				Brush[] backBrushes = new Brush[] { SystemBrushes.Control, SystemBrushes.Highlight };
				Brush[] textBrushes = new Brush[] { SystemBrushes.ControlText, SystemBrushes.HighlightText };
                // Indexes the brush pairs, so the focused row's caption is drawn in highlight
                // colours; painting the focused row also re-places the combo, which covers
                // scrolling.
                int isFocused = (e.State & DrawItemState.Focus) != 0 ? 1 : 0;
                if((e.State & DrawItemState.Focus) != 0) {
                    CheckEditorPos();
                }
                StringFormat sf = new StringFormat();
                sf.Trimming = StringTrimming.EllipsisCharacter;
                sf.LineAlignment = StringAlignment.Center;
                sf.FormatFlags = StringFormatFlags.NoWrap;
                Rectangle r = GetItemRectangle(e.Index);
                // One-pixel lines at the row's bottom and at the caption's right edge draw the
                // grid, and the caption fill is shrunk by one pixel so it does not cover them.
                r.Y = r.Bottom - 1;
                r.Height = 1;
                gr.FillRectangle(SystemBrushes.ControlDark, r);
                Rectangle r1 = GetCaptionRectangle(e.Index);
                r = r1;
                r.X = r.Right - 1;
                r.Width = 1;
                gr.FillRectangle(SystemBrushes.ControlDark, r);
                r1.Height -= 1;
                r1.Width -= 1;
                string caption = this.Items[e.Index].ToString();
                gr.FillRectangle(backBrushes[isFocused], r1);
                gr.DrawString(caption, this.Font, textBrushes[isFocused], r1, sf);
                r = GetValueRectangle(e.Index);
                r.Height -= 1;
                gr.FillRectangle(SystemBrushes.Window, r);
                gr.DrawString(this.Values[e.Index].ToString(), this.Font, SystemBrushes.WindowText, r, sf);
                sf.Dispose();
            }
        }
        private System.ComponentModel.Container components = null;
        public GridStylesEditorForm.Inspector listBox1;
		private Hashtable styles;
		DevExpress.Utils.ViewStyleHashtable allStyles;
		GridStylesEditor editor;
		/// <summary>
		/// Set by Inspector.SetValue and read by GridStylesEditor after the drop-down closes.
		/// </summary>
		internal bool valueChanged;
		public GridStylesEditorForm(GridStylesEditor editor, Hashtable viewStyles, DevExpress.Utils.ViewStyleHashtable allStyles){
			valueChanged = false;
			this.editor = editor;
			this.allStyles = allStyles;
			this.styles = viewStyles;
			this.InitializeComponent();
			this.Init();
		}
        protected override bool ProcessDialogKey(Keys keyData) {
			// Return and Escape both close the drop-down; edits already in Values are kept either
			// way, since the editor checks only valueChanged.
			if(keyData == Keys.Return) {
                editor.edSvc.CloseDropDown();
                return true;
            }
            if(keyData == Keys.Escape) {
                editor.edSvc.CloseDropDown();
                return true;
            }
            return base.ProcessDialogKey(keyData);
        }
        protected override void Dispose( bool disposing ) {
			Font font = this.Font;
            base.Dispose(disposing);
			components.Dispose();
			// The font is the one InitializeComponent made for this panel.
			if(disposing) font.Dispose();
		}

		void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			this.Font = new Font("Tahoma", 8F);

			listBox1 = new Inspector(this.Font);
			this.listBox1.Size = new System.Drawing.Size(176, 298);
			this.listBox1.DrawMode = DrawMode.OwnerDrawFixed;
			this.listBox1.Dock = DockStyle.Fill;
			this.listBox1.BorderStyle = BorderStyle.None;
			this.listBox1.TabIndex = 0;
			this.listBox1.Sorted = true;
			this.BorderStyle = BorderStyle.None;
			this.Controls.Add(this.listBox1);
        }
        protected override void OnGotFocus(EventArgs e) {
            base.OnGotFocus(e);
            // Passes focus to the list so that keys and selection reach it and its combo.
            listBox1.Focus();
        }
		void Init() {
			// Held until Values is filled, so that no row is painted without its value.
			this.listBox1.BeginUpdate();
			this.listBox1.Items.Clear();
			this.listBox1.Values.Clear();
			// Hashtable key order is unspecified; the sorted list box puts the keys in order.
			foreach(string str in styles.Keys) {
				this.listBox1.Items.Add(str);
			}
			foreach(DevExpress.Utils.ViewStyle vs in allStyles.Values) {
				this.listBox1.ComboEditor.Items.Add(vs.StyleName);
			}
			// Values is filled only after all keys are added, reading them back by index, because
			// the sorted list places each key by sort order; this keeps Values[i] paired with
			// Items[i].
			for(int i = 0; i < this.listBox1.Items.Count; i++) {
				string key = this.listBox1.Items[i].ToString();
				listBox1.Values.Add(styles[key]);
			}
			this.listBox1.EndUpdate();
            // Selecting the first row raises OnSelectedIndexChanged, which puts the combo over it.
            listBox1.SelectedItem = listBox1.Items[0];
			// The height fits eight rows; e.g. with 20-pixel rows the height is 8 × 20 = 160
			// pixels.
			this.ClientSize = new System.Drawing.Size(0, listBox1.ItemHeight * 8);
		}
	}
}
