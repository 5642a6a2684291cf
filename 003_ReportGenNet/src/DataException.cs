using System;

namespace ReportGenNet
{

// Thrown when error encountered with input data. Message contains explanation.
class DataException : System.SystemException
{
   /// <summary>
   /// Used for faults in the supplied data rather than in the template.
   /// </summary>
   public DataException(string message) : base(message)
   {
   }
}

}
