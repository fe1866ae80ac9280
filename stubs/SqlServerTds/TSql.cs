// Part of the SQL Server stand-in: rewrites the T-SQL forms that the programs send into MariaDB's
// dialect, and nothing else: select-list items "alias = expr", "top N", isnull(a, b),
// convert(type, expr), and db..table / db.dbo.table.
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;

namespace SqlServerTds
{
    public static class TSql
    {
        public static string Rewrite(string sql)
        {
            sql = Regex.Replace(sql, @"\b(\w+)\.(?:dbo)?\.(\w+)", "$1.$2", RegexOptions.IgnoreCase);
            sql = Regex.Replace(sql, @"\bisnull\s*\(", "ifnull(", RegexOptions.IgnoreCase);
            sql = Convertir(sql);

            Match top = Regex.Match(sql, @"^\s*select\s+top\s+(\d+)\s", RegexOptions.IgnoreCase);
            if (top.Success)
                sql = "select " + sql.Substring(top.Length).TrimEnd().TrimEnd(';') + " limit " + top.Groups[1].Value;

            return Alias(sql);
        }

        /// <summary>convert(type, expr) becomes cast(expr as type).</summary>
        private static string Convertir(string sql)
        {
            Match m;
            while ((m = Regex.Match(sql, @"\bconvert\s*\(", RegexOptions.IgnoreCase)).Success)
            {
                int fin = Cierre(sql, m.Index + m.Length);
                List<string> args = Partes(sql.Substring(m.Index + m.Length, fin - m.Index - m.Length));
                sql = sql.Substring(0, m.Index) + "cast(" + args[1].Trim() + " as " + args[0].Trim() + ")" + sql.Substring(fin + 1);
            }
            return sql;
        }

        /// <summary>In the select list, "alias = expr" becomes "expr as `alias`".</summary>
        private static string Alias(string sql)
        {
            Match inicio = Regex.Match(sql, @"^\s*select\s", RegexOptions.IgnoreCase);
            if (!inicio.Success) return sql;
            int desde = inicio.Length;
            int hasta = Nivel0(sql, desde, @"\bfrom\b");
            if (hasta < 0) hasta = sql.Length;

            List<string> items = Partes(sql.Substring(desde, hasta - desde));
            for (int i = 0; i < items.Count; i++)
            {
                Match a = Regex.Match(items[i], @"^(\s*)([\p{L}_][\p{L}\p{N}_]*|\[[^\]]+\])\s*=(?!=)(.*?)(\s*)$", RegexOptions.Singleline);
                if (a.Success)
                    items[i] = a.Groups[1].Value + a.Groups[3].Value.Trim() + " as `" + a.Groups[2].Value.Trim('[', ']') + "`" + a.Groups[4].Value;
            }
            return sql.Substring(0, desde) + string.Join(",", items) + sql.Substring(hasta);
        }

        /// <summary>Index of the parenthesis that closes the one opened before desde.</summary>
        private static int Cierre(string s, int desde)
        {
            int nivel = 0;
            for (int i = desde; i < s.Length; i = Siguiente(s, i))
            {
                if (s[i] == '(') nivel++;
                else if (s[i] == ')' && nivel-- == 0) return i;
            }
            throw new ArgumentException("Paréntesis sin cerrar");
        }

        /// <summary>Splits at the commas outside parentheses and strings.</summary>
        private static List<string> Partes(string s)
        {
            List<string> partes = new List<string>();
            int nivel = 0, inicio = 0;
            for (int i = 0; i < s.Length; i = Siguiente(s, i))
            {
                if (s[i] == '(') nivel++;
                else if (s[i] == ')') nivel--;
                else if (s[i] == ',' && nivel == 0)
                {
                    partes.Add(s.Substring(inicio, i - inicio));
                    inicio = i + 1;
                }
            }
            partes.Add(s.Substring(inicio));
            return partes;
        }

        /// <summary>First match of patron outside parentheses and strings, or -1.</summary>
        private static int Nivel0(string s, int desde, string patron)
        {
            int nivel = 0;
            for (int i = desde; i < s.Length; i = Siguiente(s, i))
            {
                if (s[i] == '(') nivel++;
                else if (s[i] == ')') nivel--;
                else if (nivel == 0 && Regex.Match(s.Substring(i), "^" + patron, RegexOptions.IgnoreCase).Success
                         && (i == 0 || !char.IsLetterOrDigit(s[i - 1]) && s[i - 1] != '_'))
                    return i;
            }
            return -1;
        }

        /// <summary>The next index to look at, past a whole string literal where one starts at i.</summary>
        private static int Siguiente(string s, int i)
        {
            if (s[i] != '\'') return i + 1;
            int j = i + 1;
            while (j < s.Length && !(s[j] == '\'' && (j + 1 >= s.Length || s[j + 1] != '\''))) j += s[j] == '\'' ? 2 : 1;
            return j + 1;
        }
    }
}
