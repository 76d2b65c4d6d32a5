using System;
using System.Linq;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Text.RegularExpressions;
using System.Windows.Media;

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
        
        
        public void RunSpellingError(SpellingError se, TextPointer tp)
        {
            current_se = se;

            // A plain TextBox gives a character index for the error. "\r\n" is reduced to "\n" so
            // that offsets count each line break once.
            TextBox tb = new TextBox();
            tb.Text = rtb.GetText().Replace("\r\n", "\n");
            int idx = tb.GetNextSpellingErrorCharacterIndex(0, LogicalDirection.Forward);
            SpellingError spell = tb.GetSpellingError(idx);

            // The preview is filled only when this SpellingError is the same object as the first
            // one found in the TextBox.
            if (se == spell)
            {
                richTextBox1.Document.Blocks.Clear();

                // The paragraph containing the error is shown in the read-only preview box.
                richTextBox1.Document.Blocks.Add(tp.Paragraph);

                FlowDocument flowDoc = (FlowDocument)tp.Parent;
                TextRange range = new TextRange(flowDoc.ContentStart, flowDoc.ContentEnd);

                // range.Text is used as a regular-expression pattern. The match's index and length
                // then select the text to mark in bold red.
                Match match = Regex.Match(richTextBox1.GetText().Replace("\r\n", "\n"), range.Text);

                var tr = richTextBox1.SelectText(match.Index, match.Length);
                tr.ApplyPropertyValue(TextElement.FontWeightProperty, FontWeights.Bold);
                tr.ApplyPropertyValue(TextElement.ForegroundProperty, Brushes.Red);

                listBox1.ItemsSource = se.Suggestions.ToList();

                listBox1.SelectedIndex = 0;
            }
        }
        

        private void button1_Click(object sender, RoutedEventArgs e)
        {

        }

        private void button2_Click(object sender, RoutedEventArgs e)
        {

        }

        private void button3_Click(object sender, RoutedEventArgs e)
        {

        }

        private void button4_Click(object sender, RoutedEventArgs e)
        {

        }

        private void button5_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
