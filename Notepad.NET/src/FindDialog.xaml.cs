using System;
using System.Windows;
using System.Windows.Controls;

namespace Notepad.NET
{
    /// <summary>
    /// Finds the typed text in the document, case-insensitively, and selects the next match after
    /// the last one found. When there is none it says so, and the next search starts from the top.
    /// </summary>
    public partial class FindDialog : Window
    {
        RichTextBox rtb = null;
        int next = 0;

        public FindDialog(ref RichTextBox _rtb, ref MainWindow _main)
        {
            InitializeComponent();

            rtb = _rtb;
            // Keeps the match visible while this dialog, not the editor, has the focus.
            rtb.IsInactiveSelectionHighlightEnabled = true;
            textBox1.Focus();
        }

        private void button1_Click(object sender, RoutedEventArgs e)
        {
            // "\r\n" is reduced to "\n" so that offsets count each line break once, as SelectText
            // does.
            string text = rtb.GetText().Replace("\r\n", "\n");
            int found = textBox1.Text == "" ? -1 : text.IndexOf(textBox1.Text, Math.Min(next, text.Length), StringComparison.CurrentCultureIgnoreCase);
            if (found < 0)
            {
                next = 0;
                MessageBox.Show(this, "Cannot find \"" + textBox1.Text + "\".", "Find");
                return;
            }

            rtb.SelectText(found, textBox1.Text.Length, true);
            next = found + textBox1.Text.Length;
        }
    }
}
