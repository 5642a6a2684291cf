using System;
using System.IO;
using System.Diagnostics;
using ReportGenNet.Doc;
using ReportGenNet.Xls;

namespace ReportGenNet
{
	public class ReportGenerator : IDisposable
	{
		private readonly ReportData m_data;
		private string m_logPath;
		private bool m_appendLog;
		/// <summary>
		/// Volatile so ProgressStatus, read from another thread, sees the generator set during
		/// GenerateReport.
		/// </summary>
		private volatile IReportFormatGenerator m_docGen;

		/// <summary>
		/// Default constructor
		/// </summary>
		public ReportGenerator()
		{
			m_data = new ReportData();
		}

		// -------------------------------------------------------------------

		/// <summary>
		/// Dispose the report generator
		/// </summary>
		public void Dispose()
		{
			if (m_docGen != null)
			{
				m_docGen.Dispose();
				m_docGen = null;
			}
		}

		/// <summary>
		/// Sets logging file path.
		/// </summary>
		/// <param name="path">Log file path or null for no log.</param>
		/// <param name="appendToFile">True to append to log file or false to overwrite.</param>
		public void SetLogFilePath(string path, bool appendToFile)
		{
			m_logPath = path;
			m_appendLog = appendToFile;
		}

		/// <summary>
		/// Loads report data from a file
		/// </summary>
		/// <param name="path"></param>
		public void LoadDataFromFile(string path)
		{
			// The logger is scoped to this call; errors are logged and then rethrown unchanged.
			using (Logger.CreateLogger(m_logPath, m_appendLog))
			{
				Logger.Log(LogSeverity.Info, "---- Reading report data from file: '{0}'", path);
				try
				{
					m_data.LoadData(path);
				}
				catch (Exception ex)
				{
					Logger.Log(LogSeverity.Error, "{0}: {1}", ex.GetType().Name, ex.Message);
					throw;
				}
			}
		}

		/// <summary>
		/// Adds a variable to the report data.
		/// </summary>
		/// <param name="name">Variable name in the form of '$code64$'</param>
		/// <param name="value">Variable string value</param>
		public void AddVariable(string name, string value)
		{
			m_data.AddVariable(name, value);
		}

		/// <summary>
		/// Clears report data
		/// </summary>
		public void ClearData()
		{
			m_data.Clear();
		}

		/// <summary>
		/// Generates the actual report
		/// </summary>
		/// <param name="templatePath">Path of report template (null to take it from the data file)</param>
		/// <param name="outputPath">Path of output report (null to take it from the data file)</param>
		public void GenerateReport(string templatePath, string outputPath)
		{
			// Dispose previous document
			if (m_docGen != null)
			{
				m_docGen.Dispose();
				m_docGen = null;
			}

			// Take template path from data file if not supplied
			if (templatePath == null)
			{
				templatePath = m_data.TemplatePath;
				if(string.IsNullOrEmpty(templatePath))
				{
					throw new ReportException("Path of report template not specified.");
				}
			}

			// Take document path from data file if not supplied
			if (outputPath == null)
			{
				outputPath = m_data.DocumentPath;
				if(string.IsNullOrEmpty(outputPath))
				{
					throw new ReportException("Path of output report not specified.");
				}
			}

			// Failure to remove old logs must not stop report generation, so it is only written to
			// debug output.
			try
			{
				// Remove old log files
				FileLogger.RemoveOldLogs(m_logPath);
			}
			catch(Exception ex)
			{
				Debug.WriteLine("Exception while removing old logs: " + ex.Message);
			}

			using(Logger.CreateLogger(m_logPath, m_appendLog))
			{
				Logger.Log(LogSeverity.Info, "--- Generating report '{0}' using template '{1}'", outputPath, templatePath);

				try
				{
					// The format is chosen by template extension alone, case-insensitive; the
					// output path's extension is not checked.
					string ext = Path.GetExtension(templatePath).ToLower();
					switch(ext)
					{
						case ".doc":
						case ".docx":
							using(var docGen = new ReportDoc(m_data))
							{
								// Published before generation so progress can be polled while it
								// runs; the using block disposes it afterwards, but the field
								// keeps the disposed instance until the next GenerateReport or
								// Dispose.
								m_docGen = docGen;
								docGen.GenerateReport(templatePath, outputPath);
							}
							break;

						case ".xls":
						case ".xlsx":
							using(var xlsGen = new ReportXls(m_data))
							{
								m_docGen = xlsGen;
								xlsGen.GenerateReport(templatePath, outputPath);
							}
							break;

						default:
							throw new ReportException("Unrecognized template format: " + ext);
					}

					Logger.Log(LogSeverity.Info, "--- Report generation complete.");
				}
				catch (Exception ex)
				{
					Logger.Log(LogSeverity.Error, "{0}: {1}", ex.GetType().Name, ex.Message);
					throw;
				}
			}
		}

		// -------------------------------------------------------------------

		public int ProgressStatus
		{
			get
			{
				// Copied to a local so a concurrent reset to null between the check and the call
				// cannot cause a NullReferenceException.
				IReportFormatGenerator gen = m_docGen;
				return gen != null ? gen.ProgressStatus : 0;				
			}
		}
	}
}
