using System;
using System.IO;
using ReportGenNet;

namespace ReportGenNetExample
{
	/// <summary>
	/// Fills template.xls from report.txt (or the data file named on the command line) as a caller
	/// of ReportGenNet does; the paths in the data file are taken from the data file's folder.
	/// </summary>
	static class Program
	{
		static int Main(string[] args)
		{
			string dataPath = Path.GetFullPath(args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "report.txt"));
			using (var generator = new ReportGenerator())
			{
				try
				{
					Directory.SetCurrentDirectory(Path.GetDirectoryName(dataPath));
					generator.SetLogFilePath("report.log", true);
					generator.LoadDataFromFile(dataPath);
					generator.GenerateReport(null, null);
				}
				catch (Exception ex)
				{
					Console.Error.WriteLine("Report failed: " + ex.Message);
					return 1;
				}
			}
			Console.WriteLine("Report written: " + Path.GetFullPath(File.ReadAllLines(dataPath)[1]));
			return 0;
		}
	}
}
