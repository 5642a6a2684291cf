using System;

namespace ReportGenNet
{
   /// <summary>
   /// One output engine (spreadsheet or document) that ReportGenerator drives.
   /// </summary>
   internal interface IReportFormatGenerator : IDisposable
   {
      /// <summary>
      /// Progress of the running generation, 0 to 100.
      /// </summary>
      int ProgressStatus { get; }

      void GenerateReport(string templatePath, string documentPath);
   }
}
