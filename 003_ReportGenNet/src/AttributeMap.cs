/*
 * Stores report attributes as string pairs and expands placeholders in text, written as $code$ or
 * @code@ with an optional G after the code and an optional /n index. ExpandVariables scans a
 * string left to right. It uses FindVariable to decode each placeholder into a Variable, then
 * fills the value from a caller delegate or from this map, under the key that BuildKey forms with
 * the $ marker.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using ReportGenNet.Extensions;

namespace ReportGenNet
{

   /// <summary>
   /// An attribute map has string keys and string values. 
   /// It can optionally parse the content of a string and expand variables therein. 
   /// Variables are surrounded with dollar signs, and may represent multiple values.
   /// </summary>
   internal class AttributeMap : System.Collections.Generic.Dictionary<string, string>
   {
      public struct Variable
      {
         public string code;
         public int index;
         public bool graph;
         public string value;
         public char marker;

         public string BuildKey()
         {
            return BuildKey(marker);
         }

         /// <summary>
         /// Adds the index part only when index is above 0: code ABC, index 2 and marker $ give
         /// $ABC$/2$, while index 0 gives $ABC$.
         /// </summary>
         public string BuildKey(char with_marker)
         {
            string k = with_marker + code + with_marker;
            if (index > 0)
            {
               k += "/" + index + with_marker;
            }
            return k;
         }
      }

      public delegate bool GetValueDelegate(ref Variable var);

      /// <summary>
      /// The lazy \w+? lets the optional G split a trailing G off as the graph flag: $ABCG$/2$
      /// yields code ABC, G present, index 2.
      /// </summary>
      public static readonly System.Text.RegularExpressions.Regex dollarSignRegex = new System.Text.RegularExpressions.Regex(@"\$(\w+?)(G)?\$(/(\d+)\$)?", RegexOptions.ECMAScript);
      public static readonly System.Text.RegularExpressions.Regex atSignRegex = new System.Text.RegularExpressions.Regex(@"@(\w+?)(G)?@(/(\d+)@)?", RegexOptions.ECMAScript);
      static char[] markers = new[] { '$', '@' };

      public int ExpandVariables(ref string s, ref Variable firstVar, GetValueDelegate valueDelegate = null)
      {
         if (s.Length == 0 || s.IndexOfAny(markers) < 0)
            return 0;

         int numMatches = 0;
         var sb = new StringBuilder();
         int pos = 0;
         while (pos < s.Length)
         {
            Variable var = new Variable();
            Match m = FindVariable(ref var, s, pos);
            if (m == null)
            {
               sb.Append(s.Substring(pos));
               break;
            }
            sb.Append(s.Substring(pos, m.Index - pos));
            if (valueDelegate != null)
            {
               valueDelegate(ref var);
            }
            else
            {
               string key = var.BuildKey(markers[0]);
               var.value = this.GetValue(key);
            }
            // Unless ReportData.IsCodeNumeric accepts the code, each | in the value becomes a line
            // break.
            if (var.value != null)
            {
               if (ReportData.IsCodeNumeric(var.code) == false)
               {
                  var.value = var.value.Replace("|", Environment.NewLine);
               }
               sb.Append(var.value);
            }
            ++numMatches;
            if (numMatches == 1)
               firstVar = var;
            pos = m.Index + m.Length;
         }

         if (numMatches > 0)
            s = sb.ToString();

         return numMatches;
      }

      /// <summary>
      /// The @ form is searched first; the $ form is tried only when no @ placeholder exists from
      /// pos onward. On no match it returns null, with var.marker left at $.
      /// </summary>
      public static Match FindVariable(ref Variable var, string s, int pos = 0)
      {
         var.marker = '@';
         Match m = atSignRegex.Match(s, pos);
         if (!m.Success)
         {
            var.marker = '$';
            m = dollarSignRegex.Match(s, pos);
            if (!m.Success)
               return null;
         }

         var.code = m.Groups[1].Value;
         var.index = string.IsNullOrEmpty(m.Groups[4].Value) ? 0 : int.Parse(m.Groups[4].Value);
         var.graph = string.IsNullOrEmpty(m.Groups[2].Value) ? false : true;
         return m;
      }

      /// <summary>
      /// Returns false with dblVal 0 when the key is missing or its text is not an
      /// invariant-culture number: "1.5" parses, "1,5" does not.
      /// </summary>
      public bool GetValueAsDouble(string key, out double dblVal)
      {
         bool bIsNumeric = false;
         dblVal = 0;

         string s = this.GetValue(key);
         if (s != null)
            bIsNumeric = double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out dblVal);
         return bIsNumeric;
      }
   } // AttributeMap
}
