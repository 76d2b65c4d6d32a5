using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;

namespace Notepad.NET.Windows
{
    /// <summary>
    /// Shows the chosen picture; Insert puts it into the document at the selection.
    /// </summary>
    public partial class InsertImageWindow : Window
    {
        RichTextBox rtb = null;

        public InsertImageWindow(ref RichTextBox _rtb, string file)
        {
            InitializeComponent();

            rtb = _rtb;
            image1.Source = new BitmapImage(new Uri(file));
        }

        private void button1_Click(object sender, RoutedEventArgs e)
        {
            Image img = new Image();
            img.Source = image1.Source;
            rtb.InsertImage(img);
            Close();
        }
    }
}
