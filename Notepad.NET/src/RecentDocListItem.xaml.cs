using System.Windows.Controls;

namespace Notepad.NET
{
    /// <summary>
    /// One entry of the recent documents list: label1 holds the file name, label2 the full path.
    /// </summary>
    public partial class RecentDocListItem : UserControl
    {
        public RecentDocListItem()
        {
            InitializeComponent();
        }
    }
}
