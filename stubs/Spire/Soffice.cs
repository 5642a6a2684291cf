// Part of the stand-in for the commercial Spire.Xls and Spire.Doc libraries: the formats NPOI cannot
// write or read (.ods, .pdf, .doc) are converted by LibreOffice (soffice --headless --convert-to).
using System;
using System.Diagnostics;
using System.IO;

namespace Spire
{
	static class Soffice
	{
		/// <summary>
		/// Has write put a file of the kind fromExt into a temporary folder, converts it with soffice
		/// to the kind toExt and gives the converted file's bytes. Each call has its own folder and
		/// LibreOffice profile, so that calls may run at once; the folder is deleted afterwards.
		/// </summary>
		internal static byte[] Convert(string fromExt, Action<Stream> write, string toExt)
		{
			string dir = Path.Combine(Path.GetTempPath(), "soffice-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			try
			{
				string source = Path.Combine(dir, "file." + fromExt);
				using (var stream = File.Create(source))
					write(stream);
				var info = new ProcessStartInfo("soffice", string.Format("--headless \"-env:UserInstallation={0}\" --convert-to {1} --outdir \"{2}\" \"{3}\"",
					new Uri(Path.Combine(dir, "profile")).AbsoluteUri, toExt, Path.Combine(dir, "out"), source))
				{
					UseShellExecute = false,
					RedirectStandardOutput = true,
					RedirectStandardError = true,
				};
				string output;
				using (Process process = Process.Start(info))
				{
					output = process.StandardOutput.ReadToEnd() + process.StandardError.ReadToEnd();
					process.WaitForExit();
				}
				string target = Path.Combine(dir, "out", "file." + toExt);
				if (!File.Exists(target))
					throw new IOException(string.Format("soffice could not convert .{0} to .{1}: {2}", fromExt, toExt, output.Trim()));
				return File.ReadAllBytes(target);
			}
			finally
			{
				Directory.Delete(dir, true);
			}
		}
	}
}
