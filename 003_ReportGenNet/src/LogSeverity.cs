namespace ReportGenNet
{
   /// <summary>
   /// Severity of a log message; Warning and info are second names of Warn and Info.
   /// </summary>
   public enum LogSeverity
   {
      Debug,
      Info,
      Warn,
      Error,
      Warning = Warn,
      info = Info,
   }
}
