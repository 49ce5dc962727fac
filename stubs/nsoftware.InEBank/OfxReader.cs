// Reads the parts of an OFX statement (SGML or XML form) that InEBank's statement components expose.
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace nsoftware.InEBank
{
    internal static class OfxReader
    {
        /// <summary>The value of the first &lt;tag&gt; in the text: up to the next tag or line end.</summary>
        internal static string Value(string text, string tag)
        {
            var m = Regex.Match(text ?? "", "<" + tag + ">([^<\\r\\n]*)", RegexOptions.IgnoreCase);
            return m.Success ? m.Groups[1].Value.Trim() : "";
        }

        /// <summary>The text inside the first &lt;tag&gt;…&lt;/tag&gt; block.</summary>
        internal static string Block(string text, string tag)
        {
            var m = Regex.Match(text ?? "", "<" + tag + ">(.*?)</" + tag + ">", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            return m.Success ? m.Groups[1].Value : "";
        }

        /// <summary>OFX dates are yyyyMMdd[HHmmss[.xxx]][tz]; shown as MM/dd/yyyy.</summary>
        internal static string Date(string ofxDate)
        {
            if (ofxDate == null || ofxDate.Length < 8) return ofxDate ?? "";
            return ofxDate.Substring(4, 2) + "/" + ofxDate.Substring(6, 2) + "/" + ofxDate.Substring(0, 4);
        }

        internal static List<TransactionDetail> Transactions(string ofx)
        {
            var list = new List<TransactionDetail>();
            foreach (Match m in Regex.Matches(ofx ?? "", "<STMTTRN>(.*?)</STMTTRN>", RegexOptions.IgnoreCase | RegexOptions.Singleline))
            {
                string t = m.Groups[1].Value;
                string name = Value(t, "NAME");
                list.Add(new TransactionDetail
                {
                    TypeDescription = Value(t, "TRNTYPE"),
                    DatePosted = Date(Value(t, "DTPOSTED")),
                    Date = Date(Value(t, "DTUSER") != "" ? Value(t, "DTUSER") : Value(t, "DTPOSTED")),
                    Amount = Value(t, "TRNAMT"),
                    FITID = Value(t, "FITID"),
                    CheckNumber = Value(t, "CHECKNUM"),
                    Name = name,
                    PayeeName = name,
                    Memo = Value(t, "MEMO"),
                    Aggregate = m.Value
                });
            }
            return list;
        }
    }
}
