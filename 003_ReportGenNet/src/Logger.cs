/*
 * Routes log messages through one static Logger. Each constructor makes the new object the current
 * instance and Dispose clears it. The static Log formats and writes through that instance, and
 * does nothing when there is none. CreateLogger picks a debug-output logger for a null path and a
 * file logger otherwise. FileLogger writes to a file named with its creation date, opened on first
 * write, and RemoveOldLogs deletes dated files from earlier days.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace ReportGenNet
{
   public abstract class Logger : IDisposable
   {
      static Logger instance = null;

      protected abstract void WriteLogMessage(LogSeverity severity, string message);
      StringBuilder m_buffer = new StringBuilder();

      public Logger()
      {
         instance = this;
      }

      public virtual void Dispose()
      {
         instance = null;
      }

      /// <summary>
      /// One reused buffer is cleared per message. The format is always applied as a composite
      /// format string, so literal braces must be doubled; output reads "yyyy-MM-dd HH:mm:ss.fff
      /// [info] text" with the severity name in brackets.
      /// </summary>
      protected virtual string FormatMessage(LogSeverity severity, string format, params object[] args)
      {
         m_buffer.Length = 0;
         m_buffer.Append(DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff "));
         m_buffer.AppendFormat("[{0}] ", severity.ToString());
         m_buffer.AppendFormat(format, args);
         return m_buffer.ToString();
      }

      public static Logger CreateLogger(string path, bool appendToFile)
      {
         Logger logger;
         if (path == null)
            logger = new DebugLogger();
         else
            logger = new FileLogger(path, appendToFile);
         return logger;
      }

      public static void Log(LogSeverity severity, string format, params object[] args)
      {
         if (instance != null)
         {
            string msg = instance.FormatMessage(severity, format, args);
            instance.WriteLogMessage(severity, msg);
         }
      }
   }

   public class DebugLogger : Logger
   {
      /// <summary>
      /// Debug.WriteLine is compiled only when DEBUG is defined, so release builds drop these
      /// messages.
      /// </summary>
      protected override void WriteLogMessage(LogSeverity severity, string message)
      {
         Debug.WriteLine(message);
      }
   }

   public class FileLogger : Logger
   {
      readonly string m_path;
      readonly bool m_append;
      FileStream m_stream;
      StreamWriter m_writer;
      bool m_debugEnabled;

      public FileLogger(string path, bool append)
      {
         // The date is fixed at construction, so a logger kept open past midnight keeps writing to
         // the earlier day's file.
         m_path = CreateFileNameWithDate(path, DateTime.Now);
         m_append = append;
         m_debugEnabled = true;
      }

      public override void Dispose()
      {
         CloseStream();
         base.Dispose();
      }

      public bool DebugEnabled
      {
         get { return m_debugEnabled; }
         set { m_debugEnabled = value; }
      }

      /// <summary>
      /// The file is opened on the first message, so an unwritable path fails inside Log rather
      /// than at construction.
      /// </summary>
      protected override void WriteLogMessage(LogSeverity severity, string message)
      {
         if (m_writer == null)
         {
            OpenStream();
         }
         if (m_writer != null)
         {
            m_writer.WriteLine(message);
         }
         if (m_debugEnabled)
         {
            Debug.WriteLine(message);
         }
      }

      void OpenStream()
      {
         if (m_stream == null)
         {
            // Append keeps earlier entries in the same day's file; Create truncates it.
            FileMode mode = m_append ? FileMode.Append : FileMode.Create;
            m_stream = new FileStream(m_path, mode, FileAccess.Write);
         }
         if (m_writer == null)
         {
            m_writer = new StreamWriter(m_stream, Encoding.Default);
            m_writer.AutoFlush = true; // need AutoFlush on as long as Logger remains open
         }
      }

      void CloseStream()
      {
         if (m_writer != null)
         {
            m_writer.Dispose();
            m_writer = null;
         }
         if (m_stream != null)
         {
            m_stream.Dispose();
            m_stream = null;
         }
      }

      /// <summary>
      /// Inserts the date before the extension: report.log becomes report_yyyy-MM-dd.log with the
      /// given date filled in.
      /// </summary>
      public static string CreateFileNameWithDate(string path, DateTime date)
      {
         string ext = Path.GetExtension(path);
         path = Path.ChangeExtension(path, null);
         return path + date.ToString("_yyyy-MM-dd") + ext;
      }

      /// <summary>
      /// Lists files that start with the log's base name and have its extension, then deletes those
      /// ending in _yyyy-MM-dd and dated before today; a failure on one file goes to debug output,
      /// and the rest are still checked.
      /// </summary>
      public static void RemoveOldLogs(string logPath)
      {
         string dir = Path.GetDirectoryName(Path.GetFullPath(logPath));
         string nam = Path.GetFileNameWithoutExtension(logPath);
         string ext = Path.GetExtension(logPath);
         if (ext.StartsWith(".")) ext = ext.Substring(1);

         Regex regex = new Regex("_(\\d{4})-(\\d{2})-(\\d{2})\\." + ext + "$", RegexOptions.IgnoreCase | RegexOptions.ECMAScript);
         DirectoryInfo di = new DirectoryInfo(dir);
         var logFiles = di.GetFiles(nam + "*." + ext, SearchOption.TopDirectoryOnly);
         foreach (var f in logFiles)
         {
            try
            {
               CheckAndRemoveLog(f, regex);
            }
            catch (Exception ex)
            {
               Debug.WriteLine("Exception while removing log file: " + ex.Message);
            }
         }
      }

      /// <summary>
      /// Skips directories and names without a date suffix. Only dates strictly before today are
      /// deleted, so today's and later files remain. An impossible date such as month 13 makes the
      /// DateTime constructor throw, which RemoveOldLogs catches.
      /// </summary>
      private static void CheckAndRemoveLog(FileInfo f, Regex dateRegex)
      {
         DateTime today = DateTime.Now.Date;
         FileAttributes fa = File.GetAttributes(f.FullName);
         if ((fa & FileAttributes.Directory) == 0)
         {
            Match m = dateRegex.Match(f.Name);
            if (m.Success)
            {
               int y = int.Parse(m.Groups[1].Value);
               int mo = int.Parse(m.Groups[2].Value);
               int d = int.Parse(m.Groups[3].Value);
               DateTime dt = new DateTime(y, mo, d);
               if (dt.CompareTo(today) < 0)
               {
                  Debug.WriteLine("Deleting old log file: " + f.FullName);

                  File.Delete(f.FullName);
               }
            }
         }
      }
   }

}
