/*
 * Abstract base for plugins that import a file into, or export one from, a WPF RichTextBox.
 */
using System.Windows.Media;
using System.Windows.Controls;

namespace Notepad.NET.SDK
{
    public abstract class FileImportExportPlugin : IPlugin
    {
        public abstract string Name { get; }
        public abstract string SupportURL { get; }
        public abstract FileImportExportPluginType PluginType { get; }
        public abstract string FileDescription { get; }
        public abstract string FileExtension { get; }
        public abstract ImageSource FileIcon { get; }

        /// <summary>
        /// Both methods do nothing by default, so a subclass overrides only the direction it
        /// supports.
        /// </summary>
        public virtual void Import(string file, RichTextBox rtb) { }
        public virtual void Export(string file, RichTextBox rtb) { }
    }

    public enum FileImportExportPluginType
    {
        /// <summary>
        /// Values are distinct bits: Both is 3, the bitwise OR of Import (1) and Export (2).
        /// </summary>
        Import = 1,
        Export = 2,
        Both = 3
    }
}
