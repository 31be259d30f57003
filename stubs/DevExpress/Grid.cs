// Stand-in for the grid suite's GridControl, views, bands and styles (the suite can't be had
// here): the members that 001_DevExpressXtraGrid calls, doing their work for real.
using System.Collections;
using System.Collections.Generic;

namespace DevExpress.Utils {
	public class ViewStyle {
		public ViewStyle(string styleName) { StyleName = styleName; }
		public string StyleName { get; set; }
	}

	/// <summary>The grid control's styles, keyed by style name.</summary>
	public class ViewStyleHashtable : Hashtable { }
}

namespace DevExpress.XtraGrid {
	public class GridControl {
		public DevExpress.Utils.ViewStyleHashtable Styles { get; } = new DevExpress.Utils.ViewStyleHashtable();
	}
}

namespace DevExpress.XtraGrid.Views.Grid {
	public class GridView {
		public GridControl GridControl { get; set; }
		/// <summary>Lays the view out again after its settings changed.</summary>
		public virtual void LayoutChanged() { }
	}
}

namespace DevExpress.XtraGrid.Views.BandedGrid {
	public class GridBand {
		internal GridBandCollection Collection;
		public string Name { get; set; }
		public List<string> Columns { get; } = new List<string>();
		/// <summary>Takes the band out of its view.</summary>
		public void Dispose() {
			if(Collection != null) Collection.Remove(this);
			Collection = null;
		}
	}

	public class GridBandCollection : IEnumerable {
		readonly List<GridBand> bands = new List<GridBand>();
		public int Count { get { return bands.Count; } }
		public GridBand this[int index] { get { return bands[index]; } }
		/// <summary>The band of that name, or null.</summary>
		public GridBand this[string name] { get { return bands.Find(b => b.Name == name); } }
		/// <summary>A new band with a name no band of the collection has.</summary>
		public GridBand Add() {
			int n = bands.Count + 1;
			while(this["gridBand" + n] != null) n++;
			GridBand band = new GridBand { Name = "gridBand" + n, Collection = this };
			bands.Add(band);
			return band;
		}
		internal void Remove(GridBand band) { bands.Remove(band); }
		public IEnumerator GetEnumerator() { return bands.GetEnumerator(); }
	}

	public class BandedGridView : DevExpress.XtraGrid.Views.Grid.GridView {
		int lockCount;
		public GridBandCollection Bands { get; } = new GridBandCollection();
		public void BeginUpdate() { lockCount++; }
		public void EndUpdate() {
			if(--lockCount == 0) LayoutChanged();
		}
		/// <summary>
		/// Puts the source's columns into this view's bands of the same names; with clear, each
		/// band's own columns go first.
		/// </summary>
		void AssignColumns(BandedGridView source, bool clear) {
			foreach(GridBand band in Bands) {
				if(clear) band.Columns.Clear();
				GridBand from = source.Bands[band.Name];
				if(from != null) band.Columns.AddRange(from.Columns);
			}
		}
	}
}
