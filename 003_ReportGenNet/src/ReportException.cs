using System;

namespace ReportGenNet
{

// Thrown when error encountered. Message contains explanation of what went wrong.
class ReportException : System.SystemException
{
   /// <summary>
   /// The message is meant to be shown to the user as the explanation.
   /// </summary>
   public ReportException(string message) : base(message)
   {
   }
}

}
