/*
 * Makes the destination banded view's bands match the source's by name, inside one
 * BeginUpdate/EndUpdate pair. Destination bands with no same-named source band are disposed. Each
 * unmatched source band gets a new destination band and takes its name. Finally a non-public
 * AssignColumns, found by reflection, is invoked on the destination with the source.
 */
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.BandedGrid;
using System.Reflection;
namespace DevExpress.XtraGrid.Frames {
	public class XtraGridBandsCopier {
		BandedGridView  source, destination;
		public XtraGridBandsCopier(BandedGridView source, BandedGridView destination) {
			this.source = source;
			this.destination = destination;
		}
		public BandedGridView Source { get { return source; } }
		public BandedGridView Destination { get { return destination; } }
		public void Copy() {
			if(Source == null || Destination == null) return;
			Destination.BeginUpdate();
			try {
				DeleteBands();
				CreateBands();
				AssignBands();
			} finally {
				Destination.EndUpdate();
			}
		}
		void DeleteBands() {
			// Counting down keeps the unvisited indexes stable if disposing a band drops it from
			// the collection.
			for(int i = Destination.Bands.Count - 1; i >= 0; i--) {
				if(Source.Bands[Destination.Bands[i].Name] == null) Destination.Bands[i].Dispose();
			}
		}
		void CreateBands() {
			for(int i = 0; i < Source.Bands.Count; i++) {
				// Blanking the unmatched source names marks them for the next loop, which renames
				// each to the destination's generated name, so the source view is changed too.
				if(Destination.Bands[Source.Bands[i].Name] == null) Source.Bands[i].Name = string.Empty;
			}
			GridBand band;
			for(int i = 0; i < Source.Bands.Count; i++) {
				if(Source.Bands[i].Name == string.Empty) {
					band = Destination.Bands.Add();
					Source.Bands[i].Name = band.Name;
				}
			}
		}
		void AssignBands() {
			MethodInfo method = Source.GetType().GetMethod("AssignColumns", BindingFlags.Instance | BindingFlags.NonPublic);
			if(method != null) {
				method.Invoke(Destination, new object[] { Source, true});
			}
		}
	}
}
