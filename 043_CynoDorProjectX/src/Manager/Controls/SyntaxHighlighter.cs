using System.Text.RegularExpressions;
using System.Windows.Media;
using AurelienRibon.Ui.SyntaxHighlightBox;

namespace CynoDor.ProjectX.Manager.Controls
{
    /// <summary>
    /// Colours the macro text of the macro editor (MapBasic/SQL): comments, strings and keywords
    /// </summary>
    public class SyntaxHighlighter : IHighlighter
    {
        private static readonly Regex Comments = new Regex(@"('|--)[^\r\n]*");
        private static readonly Regex Strings = new Regex("\"[^\"\\r\\n]*\"|'[^'\\r\\n]*'");
        private static readonly Regex Keywords = new Regex(@"\b(select|from|where|and|or|not|into|order|group|by|set|update|insert|delete|values|in|like|between|is|null|run|command|open|close|table|map|add|layer|window|dim|as|if|then|else|end|call|include)\b", RegexOptions.IgnoreCase);

        /// <summary>
        /// Keywords first, then strings and comments over them; a text block has no state for the next one
        /// </summary>
        public int Highlight(FormattedText text, int previousBlockCode)
        {
            foreach (Match m in Keywords.Matches(text.Text))
                text.SetForegroundBrush(Brushes.Blue, m.Index, m.Length);
            foreach (Match m in Strings.Matches(text.Text))
                text.SetForegroundBrush(Brushes.Brown, m.Index, m.Length);
            foreach (Match m in Comments.Matches(text.Text))
                text.SetForegroundBrush(Brushes.Green, m.Index, m.Length);
            return 0;
        }
    }
}
