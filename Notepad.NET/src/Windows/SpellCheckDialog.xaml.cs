using System;
using System.Linq;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Text.RegularExpressions;
using System.Windows.Media;
using System.Windows.Threading;

namespace Notepad.NET.Windows
{
    public partial class SpellCheckDialog : Window
    {
        RichTextBox rtb = null;

        /// <summary>
        /// Searches for the first spelling error from the document start. If none is found, it
        /// shows a message and closes the dialog.
        /// </summary>
        public SpellCheckDialog(ref RichTextBox _rtb)
        {
            InitializeComponent();

            rtb = _rtb;

            TextPointer tp = rtb.GetNextSpellingErrorPosition(rtb.Document.ContentStart, LogicalDirection.Forward);

            if (tp != null)
            {
                RunSpellingError(rtb.GetSpellingError(tp), tp);
            }
            else
            {
                MessageBox.Show("No spelling errors found!");
                Close();
            }
        }

        private SpellingError current_se = null;
        private TextPointer current_tp = null;

        /// <summary>
        /// Shows the error at tp: the preview holds the text of its paragraph with the misspelt
        /// word in bold red, and the list its suggestions with the first one selected.
        /// </summary>
        public void RunSpellingError(SpellingError se, TextPointer tp)
        {
            current_se = se;
            current_tp = tp;

            richTextBox1.Document.Blocks.Clear();
            richTextBox1.Document.Blocks.Add(new Paragraph(new Run(new TextRange(tp.Paragraph.ContentStart, tp.Paragraph.ContentEnd).Text)));

            // The misspelt word is the regular-expression pattern, matched from the error's own
            // offset in the paragraph, counted like the preview's text with each line break once.
            // The match's index and length then select the text to mark in bold red.
            TextRange word = rtb.GetSpellingErrorRange(tp);
            int offset = new TextRange(tp.Paragraph.ContentStart, word.Start).Text.Replace("\r\n", "\n").Length;
            Match match = new Regex(Regex.Escape(word.Text)).Match(richTextBox1.GetText().Replace("\r\n", "\n"), offset);

            var tr = richTextBox1.SelectText(match.Index, match.Length);
            tr.ApplyPropertyValue(TextElement.FontWeightProperty, FontWeights.Bold);
            tr.ApplyPropertyValue(TextElement.ForegroundProperty, Brushes.Red);

            listBox1.ItemsSource = se.Suggestions.ToList();

            listBox1.SelectedIndex = 0;
            // A word with no suggestion can only be ignored.
            button3.IsEnabled = button4.IsEnabled = listBox1.Items.Count > 0;
        }

        /// <summary>
        /// A pointer at the end of the error at tp that stays after the word when it is corrected.
        /// </summary>
        private TextPointer ErrorEnd(TextPointer tp)
        {
            return rtb.GetSpellingErrorRange(tp).End.GetPositionAtOffset(0, LogicalDirection.Forward);
        }

        /// <summary>
        /// The first error after from. The speller checks changed text again when the application
        /// is idle, so that runs first.
        /// </summary>
        private TextPointer FindError(TextPointer from)
        {
            Dispatcher.Invoke(DispatcherPriority.SystemIdle, new Action(delegate { }));
            return rtb.GetNextSpellingErrorPosition(from, LogicalDirection.Forward);
        }

        /// <summary>
        /// Shows the first error after from; after the last one, says that the check is complete
        /// and closes.
        /// </summary>
        private void NextError(TextPointer from)
        {
            TextPointer tp = FindError(from);
            if (tp != null)
            {
                RunSpellingError(rtb.GetSpellingError(tp), tp);
                return;
            }

            MessageBox.Show("The spelling check is complete.");
            Close();
        }

        private void button1_Click(object sender, RoutedEventArgs e)
        {
            NextError(ErrorEnd(current_tp));
        }

        private void button2_Click(object sender, RoutedEventArgs e)
        {
            TextPointer from = ErrorEnd(current_tp);
            current_se.IgnoreAll();
            NextError(from);
        }

        private void button3_Click(object sender, RoutedEventArgs e)
        {
            TextPointer from = ErrorEnd(current_tp);
            current_se.Correct((string)listBox1.SelectedItem);
            NextError(from);
        }

        private void button4_Click(object sender, RoutedEventArgs e)
        {
            string word = rtb.GetSpellingErrorRange(current_tp).Text;
            TextPointer from = ErrorEnd(current_tp);
            for (TextPointer tp = current_tp; tp != null; )
            {
                TextPointer end = ErrorEnd(tp);
                if (rtb.GetSpellingErrorRange(tp).Text == word)
                {
                    rtb.GetSpellingError(tp).Correct((string)listBox1.SelectedItem);
                }
                tp = FindError(end);
            }
            NextError(from);
        }

        private void button5_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
