// Stand-in for Microsoft SQL Server's dialect (T-SQL): PostgreSQL stands in for the SQL Server that the
// program's SQL was written for, and this small step turns the T-SQL forms of that SQL into PostgreSQL
// before Shared.Tools sends it. It covers the forms the program's own SQL uses and no more:
//   TOP n                                  -> LIMIT n at the end of the statement
//   IF EXISTS (...) <statement> ELSE <statement> -> a DO block
//   a stored procedure called by name with its arguments, without EXEC -> SELECT * FROM name(arguments)
//   numbers run into keywords (5AND)       -> 5 AND
//   alias = expression in a select list    -> expression AS alias
//   (SELECT x ... ORDER BY y FOR XML PATH('')) -> string_agg of x, XML-escaped, in that order
// ISNULL and the text + operator are schema objects (db/correspondence). N'...' literals, trailing blanks
// in compared N'...' literals (N'...' is a blank-padded character value in PostgreSQL) and case-insensitive
// names PostgreSQL takes as they are.

using System;
using System.Collections.Generic;
using System.Linq;

namespace TSql
{
    public static class TSqlToPostgres
    {
        enum Kind { Word, Number, Text, Open, Close, Comma, Semicolon, Space, Other }

        class Tok
        {
            public Kind K;
            public string S;
            public Tok(Kind k, string s) { K = k; S = s; }
            public bool Is(string sWord) { return K == Kind.Word && string.Equals(S, sWord, StringComparison.OrdinalIgnoreCase); }
        }

        static readonly string[] Statements = { "SELECT", "INSERT", "UPDATE", "DELETE", "WITH", "IF", "DO", "BEGIN", "COMMIT", "ROLLBACK", "SET", "CREATE", "DROP", "ALTER", "TRUNCATE" };
        static readonly string[] SelectListEnds = { "FROM", "WHERE", "UNION", "ORDER", "GROUP", "HAVING", "INTO", "FOR" };

        /// <summary>Turns one T-SQL text (one or more ;-separated statements) into PostgreSQL.</summary>
        public static string Translate(string sSql)
        {
            if (string.IsNullOrEmpty(sSql)) return sSql;
            List<Tok> oToks = Tokenize(sSql);
            List<List<Tok>> oStatements = new List<List<Tok>>();
            List<Tok> oCurrent = new List<Tok>();
            int iDepth = 0;
            foreach (Tok t in oToks)
            {
                if (t.K == Kind.Open) iDepth++;
                if (t.K == Kind.Close) iDepth--;
                if (t.K == Kind.Semicolon && iDepth == 0) { oStatements.Add(oCurrent); oCurrent = new List<Tok>(); }
                else oCurrent.Add(t);
            }
            oStatements.Add(oCurrent);
            return string.Join(";", oStatements.Select(Statement));
        }

        static string Statement(List<Tok> t)
        {
            int iFirst = Next(t, 0, t.Count);
            if (iFirst < 0) return Emit(t);
            int iSecond = Next(t, iFirst + 1, t.Count);
            if (t[iFirst].Is("IF") && iSecond >= 0 && t[iSecond].Is("EXISTS"))
            {
                int iOpen = Next(t, iSecond + 1, t.Count);
                int iClose = Match(t, iOpen);
                int iElse = iClose + 1;
                for (int iD = 0; iElse < t.Count; iElse++)
                {
                    if (t[iElse].K == Kind.Open) iD++;
                    if (t[iElse].K == Kind.Close) iD--;
                    if (iD == 0 && t[iElse].Is("ELSE")) break;
                }
                string s = "DO $$BEGIN IF EXISTS " + Query(t.GetRange(iOpen, iClose - iOpen + 1)) +
                           " THEN " + Statement(t.GetRange(iClose + 1, iElse - iClose - 1)) + ";";
                if (iElse < t.Count) s += " ELSE " + Statement(t.GetRange(iElse + 1, t.Count - iElse - 1)) + ";";
                return s + " END IF; END$$";
            }
            if (t[iFirst].K == Kind.Word && !Statements.Contains(t[iFirst].S.ToUpperInvariant()))
            {
                // a stored procedure called by name: NAME arg1, arg2 ...
                return "SELECT * FROM " + t[iFirst].S + "(" + Emit(t.GetRange(iFirst + 1, t.Count - iFirst - 1)).Trim() + ")";
            }
            return Query(t);
        }

        static string Query(List<Tok> t)
        {
            t = new List<Tok>(t);
            XmlPath(t);
            Aliases(t);
            int iSelect = Next(t, 0, t.Count);
            if (iSelect >= 0 && t[iSelect].Is("SELECT"))
            {
                int iTop = Next(t, iSelect + 1, t.Count);
                int iN = iTop < 0 ? -1 : Next(t, iTop + 1, t.Count);
                if (iN >= 0 && t[iTop].Is("TOP") && t[iN].K == Kind.Number)
                {
                    string sN = t[iN].S;
                    t.RemoveRange(iTop, iN - iTop + 1);
                    t.Add(new Tok(Kind.Other, " LIMIT " + sN));
                }
            }
            return Emit(t);
        }

        // (SELECT item FROM ... ORDER BY order FOR XML PATH ('')) -> (SELECT string_agg(item, '' ORDER BY order) FROM ...)
        static void XmlPath(List<Tok> t)
        {
            for (int iFor = 0; iFor < t.Count; iFor++)
            {
                if (!t[iFor].Is("FOR")) continue;
                int iXml = Next(t, iFor + 1, t.Count), iPath = Next(t, iXml + 1, t.Count);
                if (iXml < 0 || iPath < 0 || !t[iXml].Is("XML") || !t[iPath].Is("PATH")) continue;
                int iEnd = Match(t, Next(t, iPath + 1, t.Count));
                int[] d = Depths(t);
                int iSelect = iFor, iFrom = -1, iOrder = iFor;
                while (iSelect > 0 && !(d[iSelect] == d[iFor] && t[iSelect].Is("SELECT"))) iSelect--;
                for (int i = iSelect; i < iFor; i++)
                {
                    if (d[i] != d[iFor]) continue;
                    if (iFrom < 0 && t[i].Is("FROM")) iFrom = i;
                    if (t[i].Is("ORDER")) iOrder = i;
                }
                string sItem = "replace(replace(replace(CAST(" + Emit(t.GetRange(iSelect + 1, iFrom - iSelect - 1)).Trim() +
                               " AS text),'&','&amp;'),'<','&lt;'),'>','&gt;')";
                string sOrder = iOrder < iFor ? " " + Emit(t.GetRange(iOrder, iFor - iOrder)).Trim() : "";
                List<Tok> oNew = new List<Tok> { new Tok(Kind.Other, "SELECT string_agg(" + sItem + ", ''" + sOrder + ") ") };
                oNew.AddRange(t.GetRange(iFrom, iOrder - iFrom));
                t.RemoveRange(iSelect, iEnd - iSelect + 1);
                t.InsertRange(iSelect, oNew);
                iFor = iSelect;
            }
        }

        // SELECT ..., ALIAS = expression, ... -> SELECT ..., expression AS ALIAS, ...
        static void Aliases(List<Tok> t)
        {
            for (int iSelect = 0; iSelect < t.Count; iSelect++)
            {
                if (!t[iSelect].Is("SELECT")) continue;
                int[] d = Depths(t);
                List<int> oStarts = new List<int> { iSelect + 1 };
                int j = iSelect + 1;
                for (; j < t.Count && d[j] >= d[iSelect]; j++)
                {
                    if (d[j] != d[iSelect]) continue;
                    if (t[j].K == Kind.Comma) oStarts.Add(j + 1);
                    else if (t[j].K == Kind.Word && SelectListEnds.Contains(t[j].S.ToUpperInvariant())) break;
                }
                oStarts.Add(j + 1);
                for (int k = oStarts.Count - 2; k >= 0; k--)
                {
                    int a = oStarts[k], b = oStarts[k + 1] - 1;
                    int p = Next(t, a, b), q = p < 0 ? -1 : Next(t, p + 1, b);
                    if (q < 0 || t[p].K != Kind.Word || t[q].S != "=" || (q + 1 < b && t[q + 1].S == "=")) continue;
                    List<Tok> oItem = new List<Tok> { new Tok(Kind.Space, " ") };
                    oItem.AddRange(t.GetRange(q + 1, b - q - 1));
                    oItem.Add(new Tok(Kind.Other, " AS " + t[p].S + " "));
                    t.RemoveRange(a, b - a);
                    t.InsertRange(a, oItem);
                }
            }
        }

        static List<Tok> Tokenize(string s)
        {
            List<Tok> o = new List<Tok>();
            int i = 0;
            while (i < s.Length)
            {
                char c = s[i];
                int j = i + 1;
                Kind k;
                if (char.IsWhiteSpace(c))
                {
                    k = Kind.Space;
                    while (j < s.Length && char.IsWhiteSpace(s[j])) j++;
                }
                else if (c == '\'' || ((c == 'N' || c == 'n') && j < s.Length && s[j] == '\''))
                {
                    k = Kind.Text;
                    if (c != '\'') j++;
                    while (j < s.Length)
                    {
                        if (s[j] != '\'') j++;
                        else if (j + 1 < s.Length && s[j + 1] == '\'') j += 2;
                        else { j++; break; }
                    }
                }
                else if (c == '"')
                {
                    k = Kind.Word;
                    while (j < s.Length && s[j] != '"') j++;
                    j = Math.Min(j + 1, s.Length);
                }
                else if (char.IsLetter(c) || c == '_' || c == '@' || c == '#')
                {
                    k = Kind.Word;
                    while (j < s.Length && (char.IsLetterOrDigit(s[j]) || s[j] == '_' || s[j] == '$' || s[j] == '#')) j++;
                }
                else if (char.IsDigit(c))
                {
                    k = Kind.Number;
                    while (j < s.Length && char.IsDigit(s[j])) j++;
                }
                else k = c == '(' ? Kind.Open : c == ')' ? Kind.Close : c == ',' ? Kind.Comma : c == ';' ? Kind.Semicolon : Kind.Other;
                o.Add(new Tok(k, s.Substring(i, j - i)));
                i = j;
            }
            return o;
        }

        // a number run into a keyword (5AND) gets its blank back
        static string Emit(List<Tok> t)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            for (int i = 0; i < t.Count; i++)
            {
                if (i > 0 && t[i - 1].K == Kind.Number && t[i].K == Kind.Word) sb.Append(' ');
                sb.Append(t[i].S);
            }
            return sb.ToString();
        }

        static int Next(List<Tok> t, int iFrom, int iTo)
        {
            if (iFrom < 0) return -1;
            for (int i = iFrom; i < iTo && i < t.Count; i++)
                if (t[i].K != Kind.Space) return i;
            return -1;
        }

        static int Match(List<Tok> t, int iOpen)
        {
            int iDepth = 0;
            for (int i = iOpen; i < t.Count; i++)
            {
                if (t[i].K == Kind.Open) iDepth++;
                if (t[i].K == Kind.Close && --iDepth == 0) return i;
            }
            return t.Count - 1;
        }

        // depth of each token: the number of brackets open around it (a bracket counts with what it encloses' parent)
        static int[] Depths(List<Tok> t)
        {
            int[] d = new int[t.Count];
            int iDepth = 0;
            for (int i = 0; i < t.Count; i++)
            {
                if (t[i].K == Kind.Close) iDepth--;
                d[i] = iDepth;
                if (t[i].K == Kind.Open) iDepth++;
            }
            return d;
        }
    }
}
