/*
 * Looks a key up without throwing: a missing key yields default(TValue), which is null for the
 * string maps this code reads.
 */
using System.Collections.Generic;

namespace ReportGenNet.Extensions
{
   static class DictExtension
   {
      public static TValue GetValue<TKey, TValue>(
          this IDictionary<TKey, TValue> dict,
          TKey key)
      {
         TValue val;
         dict.TryGetValue(key, out val);
         return val;
      }
   }
}
