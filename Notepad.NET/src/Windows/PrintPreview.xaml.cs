using System.Windows;
using System.Windows.Controls;

namespace Notepad.NET.Windows
{
    /// <summary>
    /// Shows the pages of a copy of the document, the same copy that printing paginates.
    /// </summary>
    public partial class PrintPreview : Window
    {
        public PrintPreview(RichTextBox rtb)
        {
            InitializeComponent();

            viewer.Document = rtb.GetPaginator().Source;
        }
    }
}
