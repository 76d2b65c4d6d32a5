using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;

namespace Notepad.NET
{
    /// <summary>
    /// The languages offered in the status bar's highlighting box, each with its highlighter.
    /// </summary>
    public static class SyntaxHighlighterProvider
    {
        private static readonly Dictionary<string, SyntaxHighlighter> highlighters = new Dictionary<string, SyntaxHighlighter>
        {
            { "C#", new SyntaxHighlighter("//", "abstract as base bool break case catch char class const continue default do double else enum false finally for foreach if in int interface internal is namespace new null object out override private protected public readonly ref return static string struct switch this throw true try using var virtual void while", RegexOptions.None) },
            { "JavaScript", new SyntaxHighlighter("//", "break case catch class const continue default delete do else export false finally for function if import in instanceof let new null return switch this throw true try typeof undefined var void while", RegexOptions.None) },
            { "SQL", new SyntaxHighlighter("--", "and as by create delete desc drop from group having in insert into is join left like not null on or order select set table update values where", RegexOptions.IgnoreCase) }
        };

        public static IEnumerable<string> GetLanguages()
        {
            return highlighters.Keys;
        }

        public static SyntaxHighlighter GetHighlighter(string lang)
        {
            return highlighters[lang];
        }
    }

    /// <summary>
    /// Colours one zero-based line of a RichTextBox: black, then keywords blue, and a line comment
    /// green from its marker to the end of the line.
    /// </summary>
    public class SyntaxHighlighter
    {
        private readonly string commentMarker;
        private readonly Regex keywords;

        public SyntaxHighlighter(string commentMarker, string keywords, RegexOptions options)
        {
            this.commentMarker = commentMarker;
            this.keywords = new Regex(@"\b(" + keywords.Replace(' ', '|') + @")\b", options);
        }

        public void HighlightKeywords(ref RichTextBox rtb, int line)
        {
            string text = rtb.GetLineText(line);
            if (text == null) return;

            // The line goes back to black first, so text that is no longer a keyword or a comment
            // loses its colour.
            int lineIndex = rtb.GetLineIndex(line);
            int length = text.TrimEnd('\r').Length;
            if (length > 0) rtb.SelectText(lineIndex, length).ApplyPropertyValue(TextElement.ForegroundProperty, Brushes.Black);
            foreach (Match match in keywords.Matches(text))
            {
                rtb.SelectText(lineIndex + match.Index, match.Length).ApplyPropertyValue(TextElement.ForegroundProperty, Brushes.Blue);
            }
        }

        public void HighlightComments(ref RichTextBox rtb, int line)
        {
            string text = rtb.GetLineText(line);
            int at = text == null ? -1 : text.IndexOf(commentMarker);
            if (at < 0) return;

            // The '\r' that GetLineText leaves at the end of a line is not coloured.
            rtb.SelectText(rtb.GetLineIndex(line) + at, text.TrimEnd('\r').Length - at).ApplyPropertyValue(TextElement.ForegroundProperty, Brushes.Green);
        }
    }
}
