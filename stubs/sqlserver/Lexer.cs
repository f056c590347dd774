// Stands in for SQL Server: splits T-SQL text into tokens (words, [quoted] and "quoted" names, N'strings',
// numbers, @variables, symbols), skipping comments.
using System;
using System.Collections.Generic;
using System.Text;

namespace SqlServerStandIn
{
    enum TokenKind { Word, Name, Text, Number, Symbol }

    class Token
    {
        public TokenKind Kind;
        public string Value;
        public int Start, End;
        public bool Is(string word) { return Kind == TokenKind.Word && string.Equals(Value, word, StringComparison.OrdinalIgnoreCase); }
        public override string ToString() { return Value; }
    }

    static class Lexer
    {
        public static List<Token> Split(string sql)
        {
            var tokens = new List<Token>();
            int i = 0;
            while (i < sql.Length)
            {
                char c = sql[i];
                int start = i;
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '-' && At(sql, i + 1, '-')) { while (i < sql.Length && sql[i] != '\n') i++; continue; }
                if (c == '/' && At(sql, i + 1, '*'))
                {
                    int end = sql.IndexOf("*/", i + 2, StringComparison.Ordinal);
                    i = end < 0 ? sql.Length : end + 2;
                    continue;
                }
                var t = new Token { Start = start };
                if (c == '[' || c == '"') { t.Kind = TokenKind.Name; t.Value = Quoted(sql, ref i, c == '[' ? ']' : '"'); }
                else if (c == '\'' || ((c == 'N' || c == 'n') && At(sql, i + 1, '\''))) { if (c != '\'') i++; t.Kind = TokenKind.Text; t.Value = Quoted(sql, ref i, '\''); }
                else if (char.IsDigit(c)) { t.Kind = TokenKind.Number; while (i < sql.Length && (char.IsDigit(sql[i]) || sql[i] == '.')) i++; t.Value = sql.Substring(start, i - start); }
                else if (char.IsLetter(c) || c == '_' || c == '@' || c == '#')
                {
                    t.Kind = TokenKind.Word;
                    i++;
                    while (i < sql.Length && (char.IsLetterOrDigit(sql[i]) || sql[i] == '_' || sql[i] == '@' || sql[i] == '#' || sql[i] == '$')) i++;
                    t.Value = sql.Substring(start, i - start);
                }
                else
                {
                    t.Kind = TokenKind.Symbol;
                    i += (c == '<' || c == '>' || c == '!') && At(sql, i + 1, '=') || (c == '<' && At(sql, i + 1, '>')) ? 2 : 1;
                    t.Value = sql.Substring(start, i - start);
                }
                t.End = i;
                tokens.Add(t);
            }
            return tokens;
        }

        static bool At(string s, int i, char c) { return i < s.Length && s[i] == c; }

        /// <summary>Reads a quoted part from its opening mark; a doubled closing mark stands for itself.</summary>
        static string Quoted(string sql, ref int i, char close)
        {
            var sb = new StringBuilder();
            i++;
            while (true)
            {
                if (i >= sql.Length) throw new SqlError(105, 15, "Unclosed quotation mark after the character string '" + sb + "'.", true);
                if (sql[i] == close)
                {
                    if (At(sql, i + 1, close)) { sb.Append(close); i += 2; continue; }
                    i++;
                    return sb.ToString();
                }
                sb.Append(sql[i++]);
            }
        }
    }
}
