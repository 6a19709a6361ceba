// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): the simple SQL where clauses the parts write
// (comparisons, LIKE, IN, IS [NOT] NULL, BETWEEN, AND, OR, NOT, parentheses), evaluated against a row.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

namespace ESRI.ArcGIS.Geodatabase
{
    internal sealed class WhereClause
    {
        private readonly List<string> _tokens = new List<string>();
        private int _pos;
        private Func<string, object> _field;

        private WhereClause(string sql)
        {
            Tokenize(sql ?? "");
        }

        /// <summary>True when the row (its values read through field) satisfies the clause; an empty clause matches all.</summary>
        public static bool Matches(string sql, Func<string, object> field)
        {
            if (string.IsNullOrWhiteSpace(sql)) return true;
            WhereClause w = new WhereClause(sql);
            w._field = field;
            w._pos = 0;
            object r = w.ParseOr();
            if (w._pos < w._tokens.Count) throw new System.Runtime.InteropServices.COMException("An invalid SQL statement was used: " + sql, -2147220985);
            return r is bool && (bool)r;
        }

        private void Tokenize(string s)
        {
            int i = 0;
            while (i < s.Length)
            {
                char c = s[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '\'')
                {
                    StringBuilder sb = new StringBuilder("'");
                    i++;
                    while (i < s.Length)
                    {
                        if (s[i] == '\'' && i + 1 < s.Length && s[i + 1] == '\'') { sb.Append('\''); i += 2; continue; }
                        if (s[i] == '\'') { i++; break; }
                        sb.Append(s[i++]);
                    }
                    _tokens.Add(sb.ToString());
                    continue;
                }
                if (c == '"' || c == '[')
                {
                    char end = c == '"' ? '"' : ']';
                    int j = s.IndexOf(end, i + 1);
                    if (j < 0) j = s.Length;
                    _tokens.Add("\u0001" + s.Substring(i + 1, j - i - 1));
                    i = j + 1;
                    continue;
                }
                if ("<>!=".IndexOf(c) >= 0)
                {
                    string two = i + 1 < s.Length ? s.Substring(i, 2) : "";
                    if (two == "<>" || two == "<=" || two == ">=" || two == "!=") { _tokens.Add(two); i += 2; }
                    else { _tokens.Add(c.ToString()); i++; }
                    continue;
                }
                if (c == '(' || c == ')' || c == ',') { _tokens.Add(c.ToString()); i++; continue; }
                if (char.IsDigit(c) || ((c == '-' || c == '.') && i + 1 < s.Length && (char.IsDigit(s[i + 1]) || s[i + 1] == '.')))
                {
                    Match m = Regex.Match(s.Substring(i), @"^-?\d*\.?\d+([eE][-+]?\d+)?");
                    _tokens.Add("#" + m.Value);
                    i += m.Length;
                    continue;
                }
                Match w = Regex.Match(s.Substring(i), @"^[A-Za-z_][A-Za-z0-9_.]*");
                if (w.Success) { _tokens.Add(w.Value); i += w.Length; continue; }
                _tokens.Add(c.ToString()); i++;
            }
        }

        private string Peek { get { return _pos < _tokens.Count ? _tokens[_pos] : null; } }
        private bool IsWord(string w) { return Peek != null && string.Equals(Peek, w, StringComparison.OrdinalIgnoreCase); }
        private void Expect(string t) { if (Peek != t) throw new System.Runtime.InteropServices.COMException("An invalid SQL statement was used.", -2147220985); _pos++; }

        private object ParseOr()
        {
            object l = ParseAnd();
            while (IsWord("OR")) { _pos++; object r = ParseAnd(); l = Truth(l) || Truth(r); }
            return l;
        }

        private object ParseAnd()
        {
            object l = ParseNot();
            while (IsWord("AND")) { _pos++; object r = ParseNot(); l = Truth(l) && Truth(r); }
            return l;
        }

        private object ParseNot()
        {
            // NOT simply negates the inner result, which is false for any comparison with a null.
            // With x null, NOT (x = 1) is therefore true here, where SQL's three-valued logic
            // makes it unknown and leaves the row out.
            if (IsWord("NOT")) { _pos++; return !Truth(ParseNot()); }
            return ParsePredicate();
        }

        private static bool Truth(object o) { return o is bool && (bool)o; }

        private object ParsePredicate()
        {
            if (Peek == "(")
            {
                // A parenthesised condition or a parenthesised value.
                int save = _pos;
                _pos++;
                object inner = ParseOr();
                Expect(")");
                if (inner is bool) return inner;
                _pos = save;
            }
            object left = ParseValue();
            bool not = false;
            if (IsWord("NOT")) { not = true; _pos++; }
            if (IsWord("IS"))
            {
                _pos++;
                bool isNot = false;
                if (IsWord("NOT")) { isNot = true; _pos++; }
                Expect(Peek != null && Peek.ToUpperInvariant() == "NULL" ? Peek : "NULL");
                bool isNull = left == null || left is DBNull;
                return isNot ? !isNull : isNull;
            }
            if (IsWord("LIKE"))
            {
                _pos++;
                object pat = ParseValue();
                if (left == null || left is DBNull || pat == null) return false;
                string rx = "^" + Regex.Escape(Convert.ToString(pat, CultureInfo.InvariantCulture)).Replace("%", ".*").Replace("_", ".").Replace("\\*", ".*").Replace("\\?", ".") + "$";
                bool m = Regex.IsMatch(Convert.ToString(left, CultureInfo.InvariantCulture), rx, RegexOptions.IgnoreCase | RegexOptions.Singleline);
                return not ? !m : m;
            }
            if (IsWord("IN"))
            {
                _pos++;
                Expect("(");
                bool found = false;
                while (true)
                {
                    object v = ParseValue();
                    // Compare counts two nulls as equal and a null as below any value. So x IN
                    // (NULL) matches a null x, and x NOT IN (1, 2) matches it too, where SQL
                    // matches neither.
                    if (Compare(left, v) == 0) found = true;
                    if (Peek == ",") { _pos++; continue; }
                    break;
                }
                Expect(")");
                return not ? !found : found;
            }
            if (IsWord("BETWEEN"))
            {
                _pos++;
                object lo = ParseValue();
                if (!IsWord("AND")) Expect("AND");
                _pos++;
                object hi = ParseValue();
                bool b = Compare(left, lo) >= 0 && Compare(left, hi) <= 0 && !(left == null || left is DBNull);
                return not ? !b : b;
            }
            string op = Peek;
            if (op == "=" || op == "<>" || op == "!=" || op == "<" || op == ">" || op == "<=" || op == ">=")
            {
                _pos++;
                object right = ParseValue();
                if (left == null || left is DBNull || right == null || right is DBNull) return false;
                int c = Compare(left, right);
                switch (op)
                {
                    case "=": return c == 0;
                    case "<>": case "!=": return c != 0;
                    case "<": return c < 0;
                    case ">": return c > 0;
                    case "<=": return c <= 0;
                    default: return c >= 0;
                }
            }
            return left;
        }

        private object ParseValue()
        {
            string t = Peek;
            if (t == null) throw new System.Runtime.InteropServices.COMException("An invalid SQL statement was used.", -2147220985);
            _pos++;
            if (t == "(") { object v = ParseValue(); Expect(")"); return v; }
            if (t.StartsWith("'")) return t.Substring(1);
            if (t.StartsWith("#")) return double.Parse(t.Substring(1), CultureInfo.InvariantCulture);
            if (t.StartsWith("\u0001")) return _field(t.Substring(1));
            if (string.Equals(t, "NULL", StringComparison.OrdinalIgnoreCase)) return null;
            if (string.Equals(t, "TRUE", StringComparison.OrdinalIgnoreCase)) return true;
            if (string.Equals(t, "FALSE", StringComparison.OrdinalIgnoreCase)) return false;
            if ((string.Equals(t, "date", StringComparison.OrdinalIgnoreCase) || string.Equals(t, "timestamp", StringComparison.OrdinalIgnoreCase)) && Peek != null && Peek.StartsWith("'"))
            {
                string d = Peek.Substring(1); _pos++;
                return DateTime.Parse(d, CultureInfo.InvariantCulture);
            }
            // Of the SQL functions, only UPPER and LOWER are read. Any other name is looked up as
            // a field, and the "(" after it is left unread, so Matches throws the invalid
            // statement error.
            if (Peek == "(" && (string.Equals(t, "UPPER", StringComparison.OrdinalIgnoreCase) || string.Equals(t, "LOWER", StringComparison.OrdinalIgnoreCase)))
            {
                _pos++;
                object v = ParseValue();
                Expect(")");
                string sv = v == null ? null : Convert.ToString(v, CultureInfo.InvariantCulture);
                return sv == null ? null : (t.ToUpperInvariant() == "UPPER" ? sv.ToUpperInvariant() : sv.ToLowerInvariant());
            }
            return _field(t);
        }

        internal static int Compare(object a, object b)
        {
            if (a == null || a is DBNull) return (b == null || b is DBNull) ? 0 : -1;
            if (b == null || b is DBNull) return 1;
            if (IsNumber(a) && IsNumber(b)) return Convert.ToDouble(a, CultureInfo.InvariantCulture).CompareTo(Convert.ToDouble(b, CultureInfo.InvariantCulture));
            if (a is DateTime || b is DateTime)
            {
                DateTime da, db;
                if (TryDate(a, out da) && TryDate(b, out db)) return da.CompareTo(db);
            }
            if (IsNumber(a) || IsNumber(b))
            {
                double da, db;
                if (double.TryParse(Convert.ToString(a, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture, out da)
                    && double.TryParse(Convert.ToString(b, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture, out db))
                    return da.CompareTo(db);
            }
            return string.Compare(Convert.ToString(a, CultureInfo.InvariantCulture), Convert.ToString(b, CultureInfo.InvariantCulture), StringComparison.Ordinal);
        }

        private static bool TryDate(object o, out DateTime d)
        {
            if (o is DateTime) { d = (DateTime)o; return true; }
            return DateTime.TryParse(Convert.ToString(o, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, out d);
        }

        private static bool IsNumber(object o)
        {
            return o is double || o is float || o is int || o is short || o is long || o is decimal || o is byte;
        }
    }
}
