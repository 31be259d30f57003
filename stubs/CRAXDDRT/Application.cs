// Stand-in for the report engine's automation library (a host, not rebuilt): it opens a report
// file and hands back a report object for the designer control.
using System.IO;

namespace CRAXDDRT {
	public class Application {
		/// <summary>Opens the report file; a missing file throws FileNotFoundException.</summary>
		public Report OpenReport(string filePathName) {
			return new Report(filePathName, File.ReadAllBytes(filePathName));
		}
	}

	public class Report {
		public Report(string fileName, byte[] content) {
			FileName = fileName;
			Content = content;
		}
		public string FileName { get; }
		public byte[] Content { get; }
	}
}
