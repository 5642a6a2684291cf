/*
 * Returns the last element of a list, throwing IndexOutOfRangeException on an empty list instead
 * of reading index -1.
 */
using System;
using System.Collections.Generic;

namespace ReportGenNet.Extensions
{
   static class ListExtension
   {
      public static TValue Back<TValue>(this IList<TValue> list)
      {
         int n = list.Count;
         if (n == 0)
         {
            throw new System.IndexOutOfRangeException();
         }
         return list[n - 1];
      }
   }
}
