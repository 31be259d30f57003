// Does the host's part for 001_DevExpressXtraGrid: runs the band copier on two banded views and
// prints their bands, then opens the style editor as a drop-down for a view's element styles.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using DevExpress.Utils;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Frames;
using DevExpress.XtraGrid.Utils;
using DevExpress.XtraGrid.Views.BandedGrid;
using DevExpress.XtraGrid.Views.Grid;

static class Program {
	[STAThread]
	static void Main() {
		// Each spec is a band name, a colon and comma-separated columns: the source gets Customer
		// [Name, City] and Orders [Count, Total], and the destination shares only the Customer
		// band name.
		BandedGridView source = Banded("Customer:Name,City", "Orders:Count,Total");
		BandedGridView destination = Banded("Customer:Name", "Notes:Remark");
		Print("before", source, destination);
		// The console lines printed before and after this call show what the copy changed in each
		// view's bands and columns.
		new XtraGridBandsCopier(source, destination).Copy();
		Print("after", source, destination);

		GridControl grid = new GridControl();
		foreach(string name in new[] { "Normal", "Bold", "Header", "Highlight" }) grid.Styles[name] = new ViewStyle(name);
		GridView view = new GridView { GridControl = grid };
		// Keys are element names and values are the style names put into grid.Styles just above.
		Hashtable elements = new Hashtable { { "Row", "Normal" }, { "FocusedRow", "Highlight" }, { "ColumnHeader", "Header" }, { "FooterPanel", "Bold" } };

		Form main = new Form { Text = "Grid styles", ClientSize = new Size(320, 200) };
		Label table = new Label { Dock = DockStyle.Fill, Text = Describe(elements) };
		Button edit = new Button { Text = "Styles...", Dock = DockStyle.Top };
		edit.Click += (s, e) => {
			new GridStylesEditor().EditValue(new Context(view), new DropDownService(edit), elements);
			table.Text = Describe(elements);
			// Newlines become commas so the whole table fits on one console line.
			Console.WriteLine("styles: " + Describe(elements).Replace(Environment.NewLine, ", "));
		};
		main.Controls.Add(table);
		main.Controls.Add(edit);
		Application.Run(main);
	}

	static BandedGridView Banded(params string[] bands) {
		BandedGridView view = new BandedGridView();
		foreach(string spec in bands) {
			GridBand band = view.Bands.Add();
			band.Name = spec.Split(':')[0];
			// A spec without a colon throws at [1]; an empty list after the colon adds one column
			// named with an empty string.
			band.Columns.AddRange(spec.Split(':')[1].Split(','));
		}
		return view;
	}

	static void Print(string when, BandedGridView source, BandedGridView destination) {
		foreach(var view in new[] { Tuple.Create("source", source), Tuple.Create("destination", destination) })
			Console.WriteLine(when + " " + view.Item1 + ": " + string.Join("; ", view.Item2.Bands.Cast<GridBand>().Select(b => b.Name + " [" + string.Join(", ", b.Columns) + "]")));
	}

	static string Describe(Hashtable elements) {
		// Keys are sorted, so the text does not follow the Hashtable's order: ColumnHeader =
		// Header comes first and Row = Normal last.
		return string.Join(Environment.NewLine, elements.Keys.Cast<string>().OrderBy(k => k).Select(k => k + " = " + elements[k]));
	}

	/// <summary>
	/// A bare context for the editor: Instance is the view, there is no container, property
	/// descriptor or service, and OnComponentChanging returning true lets every change go ahead.
	/// </summary>
	class Context : ITypeDescriptorContext {
		public Context(object instance) { Instance = instance; }
		public object Instance { get; }
		public IContainer Container { get { return null; } }
		public PropertyDescriptor PropertyDescriptor { get { return null; } }
		public void OnComponentChanged() { }
		public bool OnComponentChanging() { return true; }
		public object GetService(Type serviceType) { return null; }
	}

	/// <summary>Shows the editor's control in a borderless window under the button until it closes.</summary>
	class DropDownService : IWindowsFormsEditorService, IServiceProvider {
		readonly Control owner;
		Form dropDown;
		public DropDownService(Control owner) { this.owner = owner; }
		public object GetService(Type serviceType) { return serviceType == typeof(IWindowsFormsEditorService) ? this : null; }
		public void DropDownControl(Control control) {
			dropDown = new Form { FormBorderStyle = FormBorderStyle.None, ShowInTaskbar = false, StartPosition = FormStartPosition.Manual };
			dropDown.ClientSize = new Size(owner.Width, control.Height);
			// The window sits in screen coordinates just below the button's bottom-left corner, as
			// wide as the button and as tall as the editor's control.
			dropDown.Location = owner.PointToScreen(new Point(0, owner.Height));
			control.Dock = DockStyle.Fill;
			dropDown.Controls.Add(control);
			dropDown.Deactivate += (s, e) => CloseDropDown();
			// ShowDialog blocks, so DropDownControl returns only once the window closes, either
			// through CloseDropDown or by losing focus through Deactivate.
			dropDown.ShowDialog(owner.FindForm());
		}
		public void CloseDropDown() { dropDown?.Close(); }
		public DialogResult ShowDialog(Form dialog) { return dialog.ShowDialog(owner.FindForm()); }
	}
}
