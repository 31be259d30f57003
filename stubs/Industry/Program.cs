// Stand-in for industry.exe, the main program that 006_IndustryGroup starts (a host, not
// rebuilt): it only records that it started, and in which folder, in industry.log there.
using System;
using System.IO;

static class Program {
	static void Main() {
		string folder = Directory.GetCurrentDirectory();
		File.AppendAllText(Path.Combine(folder, "industry.log"), DateTime.Now.ToString("s") + " started in " + folder + Environment.NewLine);
	}
}
