/*
 * Tests a drop-down editor that maps grid element names to style names in a Hashtable, and a
 * copier that aligns one banded view's bands with another's. `EditorService` stands in for the
 * designer host: showing the drop-down synchronously runs the test's `User` action on the editor
 * form. `Press` drives keys through the protected dialog-key path. `CountingView` counts
 * relayouts, so tests can tell whether a change was applied. The editor tests cover writing a
 * style back, clearing one, closing unchanged and missing host services. The copier tests cover
 * band matching by name and null views.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using DevExpress.Utils;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Frames;
using DevExpress.XtraGrid.Utils;
using DevExpress.XtraGrid.Views.BandedGrid;
using DevExpress.XtraGrid.Views.Grid;
using Xunit;

public class GridTests {
	class CountingView : GridView {
		public int Layouts;
		/// <summary>
		/// Counts calls instead of laying out, so tests can assert how often the editor triggered a
		/// relayout.
		/// </summary>
		public override void LayoutChanged() { Layouts++; }
	}

	/// <summary>
	/// Only Instance carries data; the other members return null or do nothing.
	/// </summary>
	class Context : ITypeDescriptorContext {
		public object Instance { get; set; }
		public IContainer Container { get { return null; } }
		public PropertyDescriptor PropertyDescriptor { get { return null; } }
		public void OnComponentChanged() { }
		public bool OnComponentChanging() { return true; }
		public object GetService(Type serviceType) { return null; }
	}

	/// <summary>Plays the host's drop-down: runs the user's action on the shown control.</summary>
	class EditorService : IWindowsFormsEditorService, IServiceProvider {
		public Action<GridStylesEditorForm> User;
		public int Closed;
		/// <summary>
		/// Hands itself out only for the editor-service type, so a provider without it, such as an
		/// empty ServiceContainer, yields null.
		/// </summary>
		public object GetService(Type serviceType) { return serviceType == typeof(IWindowsFormsEditorService) ? this : null; }
		/// <summary>
		/// Runs the test action synchronously on the shown form, which the cast assumes is the
		/// styles editor form.
		/// </summary>
		public void DropDownControl(Control control) { User((GridStylesEditorForm)control); }
		public void CloseDropDown() { Closed++; }
		public DialogResult ShowDialog(Form dialog) { return DialogResult.None; }
	}

	static CountingView NewView() {
		GridControl grid = new GridControl();
		// Registers the three style names that the tests assign to elements.
		foreach(string name in new[] { "Normal", "Bold", "Header" }) grid.Styles[name] = new ViewStyle(name);
		return new CountingView { GridControl = grid };
	}

	static Hashtable Elements() {
		// Element name to style name; the tests rewrite or clear these entries in place.
		return new Hashtable { { "Row", "Normal" }, { "FocusedRow", "Bold" }, { "ColumnHeader", "Header" } };
	}

	static bool Press(Control control, Keys key) {
		// ProcessDialogKey is protected on Control, so it is reached by reflection; the result
		// says whether the key was handled.
		MethodInfo m = typeof(Control).GetMethod("ProcessDialogKey", BindingFlags.Instance | BindingFlags.NonPublic);
		return (bool)m.Invoke(control, new object[] { key });
	}

	[Fact]
	public void PickingAStyleWritesItBackAndRelaysOutTheView() {
		CountingView view = NewView();
		Hashtable elements = Elements();
		EditorService service = new EditorService {
			User = form => {
				GridStylesEditorForm.Inspector list = form.listBox1;
				// Elements and styles are both expected in alphabetical order.
				Assert.Equal(new[] { "ColumnHeader", "FocusedRow", "Row" }, list.Items.Cast<string>());
				Assert.Equal(new[] { "Bold", "Header", "Normal" }, list.ComboEditor.Items.Cast<string>());
				// Index 2 is "Row" in that order.
				list.SelectedIndex = 2;
				list.ComboEditor.Text = "Header";
				// Escape still keeps the edit, as the assertions after EditValue show.
				Assert.True(Press(form, Keys.Escape));
			}
		};
		object result = new GridStylesEditor().EditValue(new Context { Instance = view }, service, elements);
		// The same Hashtable comes back, changed in place.
		Assert.Same(elements, result);
		Assert.Equal("Header", elements["Row"]);
		Assert.Equal("Bold", elements["FocusedRow"]);
		Assert.Equal(1, view.Layouts);
		// The editor asked the host to close its drop-down exactly once.
		Assert.Equal(1, service.Closed);
	}

	[Fact]
	public void DeleteClearsTheSelectedElementsStyle() {
		CountingView view = NewView();
		Hashtable elements = Elements();
		EditorService service = new EditorService {
			User = form => {
				// Index 1 selects "FocusedRow".
				form.listBox1.SelectedIndex = 1;
				Assert.True(Press(form.listBox1, Keys.Delete));
				Assert.True(Press(form, Keys.Return));
			}
		};
		new GridStylesEditor().EditValue(new Context { Instance = view }, service, elements);
		// Delete stores an empty string instead of removing the key.
		Assert.Equal("", elements["FocusedRow"]);
		Assert.Equal(1, view.Layouts);
	}

	[Fact]
	public void ClosingWithoutAChangeLeavesTheViewUntouched() {
		CountingView view = NewView();
		Hashtable elements = Elements();
		// Only changes the selection, with no edit and no key press.
		EditorService service = new EditorService { User = form => form.listBox1.SelectedIndex = 1 };
		new GridStylesEditor().EditValue(new Context { Instance = view }, service, elements);
		// Entries are sorted by key because Hashtable enumeration order is unspecified.
		Assert.Equal(Elements().Cast<DictionaryEntry>().OrderBy(e => e.Key), elements.Cast<DictionaryEntry>().OrderBy(e => e.Key));
		Assert.Equal(0, view.Layouts);
	}

	[Fact]
	public void WithoutContextOrServiceTheValueComesBackUntouched() {
		GridStylesEditor editor = new GridStylesEditor();
		Hashtable elements = Elements();
		// A null context and a provider without the editor service each return the input
		// unchanged.
		Assert.Same(elements, editor.EditValue(null, new EditorService(), elements));
		Assert.Same(elements, editor.EditValue(new Context { Instance = NewView() }, new System.ComponentModel.Design.ServiceContainer(), elements));
		Assert.Equal(System.Drawing.Design.UITypeEditorEditStyle.DropDown, editor.GetEditStyle(new Context { Instance = NewView() }));
		// Without a context the editor offers no drop-down.
		Assert.Equal(System.Drawing.Design.UITypeEditorEditStyle.None, editor.GetEditStyle(null));
	}

	/// <summary>
	/// Each spec is "Band:col1,col2"; a spec with no colon makes a band with no columns.
	/// </summary>
	static BandedGridView Banded(params string[] bands) {
		BandedGridView view = new BandedGridView();
		foreach(string spec in bands) {
			string[] parts = spec.Split(':');
			GridBand band = view.Bands.Add();
			band.Name = parts[0];
			if(parts.Length > 1) band.Columns.AddRange(parts[1].Split(','));
		}
		return view;
	}

	[Fact]
	public void CopyMatchesTheDestinationsBandsToTheSourceByName() {
		BandedGridView source = Banded("Main:Name,Code", "Totals:Sum");
		BandedGridView destination = Banded("Main:Old", "Extra:X");
		// Keeps a reference so the test can prove the matching band is reused and not recreated.
		GridBand kept = destination.Bands["Main"];
		new XtraGridBandsCopier(source, destination).Copy();
		// "Extra" has no source counterpart and is dropped, while "Totals" is added, giving 2
		// bands.
		Assert.Equal(2, destination.Bands.Count);
		Assert.Null(destination.Bands["Extra"]);
		Assert.Same(kept, destination.Bands["Main"]);
		foreach(GridBand band in source.Bands)
			Assert.Equal(band.Columns, destination.Bands[band.Name].Columns);
		Assert.Equal(new[] { "Sum" }, destination.Bands[source.Bands[1].Name].Columns);
	}

	[Fact]
	public void CopyWithANullViewDoesNothing() {
		BandedGridView view = Banded("Main:A");
		// A null source or destination leaves the other view as it was.
		new XtraGridBandsCopier(null, view).Copy();
		new XtraGridBandsCopier(view, null).Copy();
		Assert.Equal("Main", view.Bands[0].Name);
		Assert.Equal(new[] { "A" }, view.Bands[0].Columns);
	}
}
