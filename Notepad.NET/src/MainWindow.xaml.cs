/*
 * Main ribbon window of a WPF rich-text editor, tying editing, formatting, open and save,
 * printing, spell check, find, updates and plugin menus to one RichTextBox. Two fields shared by
 * the handlers decide what Save does: CurrentFile (empty means untitled) and CurrentFormat. RTF
 * rewrites the document as RTF, Text rewrites plain text, and other formats look for an export
 * plugin by extension and otherwise fall back to Save As. Window_Loaded must run InitializeNotepad
 * before it fills the font, size, highlighter, recent-document and plugin lists and then opens any
 * command-line file. Dialog opens first pass the path through the filter plugins, and any of them
 * can cancel it.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
using System.Windows.Shell;
using System.Windows.Threading;
using Notepad.NET.SDK;
using System.Windows.Controls.Ribbon;
using System.Deployment.Application;

namespace Notepad.NET
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : RibbonWindow
    {
        /// <summary>
        /// Path of the document being edited; the empty string means untitled, and New, Save and
        /// AskOnExit branch on that. Most open and save paths set it after the load or write
        /// returns; the command-line path sets it first and resets it to empty when loading fails.
        /// </summary>
        public string CurrentFile = "";
        /// <summary>
        /// Captured in InitializeNotepad before the selection handler is hooked or RichTextBoxExt
        /// is initialised, so it holds the control's own brush; the selection handler restores it
        /// on every call.
        /// </summary>
        public Brush defaultSelectionBrush;
        /// <summary>
        /// Filled in InitializeNotepad with a New Window task; it stays null when the OS version
        /// check skips jump list setup.
        /// </summary>
        public JumpList jumpList;
        /// <summary>
        /// Only a placeholder until InitializeNotepad rewrites it to recent.txt in the executable's
        /// folder; HandleRecentFile and the recent-document loading in Window_Loaded both rely on
        /// that having run first.
        /// </summary>
        string RecentFilesFile = @"\recent.txt";
        /// <summary>
        /// Chooses how AppSaveBtn_Click writes CurrentFile. New resets it to None; text and RTF
        /// opens and saves set Text or RTF; plugin imports and exports from the menus set Other.
        /// </summary>
        public GlobalFileFormat CurrentFormat;

        /// <summary>
        /// A concrete delegate type, so the anonymous method in Window_Loaded can be passed to
        /// Dispatcher.Invoke, which takes a Delegate and cannot infer one from an anonymous method.
        /// </summary>
        public delegate void EmptyDelegate();

        public MainWindow()
        {
            // Builds the XAML tree only; the rest of setup waits for Window_Loaded, which calls
            // InitializeNotepad.
            InitializeComponent();
        }

        /// <summary>
        /// One-time setup run from Window_Loaded. It fixes the recent-list path, hooks the closing
        /// and selection events, configures the editor and font box, and loads plugins. It also
        /// syncs undo/redo and alignment with the empty document and registers the jump list. A
        /// second call would attach the Closing and selection handlers again, because each uses +=.
        /// </summary>
        public void InitializeNotepad()
        {
            // CodeBase is a file URI. Stripping the scheme prefix leaves a local path such as
            // C:/Tools/App/App.exe, forward slashes included, which FileInfo accepts, so
            // DirectoryName gives the install folder.
            FileInfo programLocation = new FileInfo( System.Windows.Application.ResourceAssembly.CodeBase.Replace("file:///", ""));
            RecentFilesFile = programLocation.DirectoryName + @"\recent.txt"; // We will try to store the recent task stuff with the application

            try
            {
                AppendDebugTitle();
            }
            catch (Exception)
            {
            }

            this.Closing += new System.ComponentModel.CancelEventHandler(MainWindow_Closing);
            defaultSelectionBrush = richTextBox1.SelectionBrush;
            richTextBox1.Document.LineHeight = 1;
            richTextBox1.SelectionChanged += new RoutedEventHandler(richTextBox1_SelectionChanged);
            richTextBox1.AcceptsTab = true;
            FontNameBox.IsEditable = true;
            FontNameBox.IsEnabled = true;
            FontNameBox.IsTextSearchEnabled = true;
            FontNameBox.IsReadOnly = false;
            richTextBox1.VerticalScrollBarVisibility = System.Windows.Controls.ScrollBarVisibility.Auto;
            // The helper gets the box and this window before its static SelectionChangedEnded
            // event is subscribed; from then on the handler below runs whenever the helper raises
            // it.
            RichTextBoxExt.Init(richTextBox1, this);
            RichTextBoxExt.SelectionChangedEnded += new RichTextBoxExt.SelectionChangedEndedHandler(RichTextBoxExt_SelectionChangedEnded);
            // Plugins are loaded here, before Window_Loaded builds the import and export menus
            // from them and before any open handler runs the filter plugins.
            PluginSystem.InitializePlugins();
            // On the fresh document both buttons normally start disabled;
            // RichTextBoxExt_SelectionChangedEnded keeps them current afterwards.
            UndoBtn.IsEnabled = richTextBox1.CanUndo;
            RedoBtn.IsEnabled = richTextBox1.CanRedo;
            // Same alignment-to-toggle mapping as in RichTextBoxExt_SelectionChangedEnded; Justify
            // matches no case and leaves the three toggles as the XAML set them.
            TextAlignment ta = (TextAlignment)richTextBox1.Selection.GetPropertyValue(Block.TextAlignmentProperty);
            switch (ta)
            {
                case TextAlignment.Center:
                    AlignLeftBtn.IsChecked = false;
                    AlignRightBtn.IsChecked = false;
                    AlignCenterBtn.IsChecked = true;
                    break;
                case TextAlignment.Left:
                    AlignLeftBtn.IsChecked = true;
                    AlignRightBtn.IsChecked = false;
                    AlignCenterBtn.IsChecked = false;
                    break;
                case TextAlignment.Right:
                    AlignLeftBtn.IsChecked = false;
                    AlignRightBtn.IsChecked = true;
                    AlignCenterBtn.IsChecked = false;
                    break;
            }

            // Jump lists are only set up when the OS version is 6.1 or later.
            if (Environment.OSVersion.Version >= new Version(6, 1))
            {
                // Setup JumpLists
                try
                {
                    // The task launches the application's own assembly with no arguments, so it
                    // starts another process with an empty document. Apply commits the list to the
                    // shell.
                    jumpList = JumpList.GetJumpList(System.Windows.Application.Current);
                    JumpTask jt = new JumpTask();
                    jt.Title = "New Window";
                    jt.ApplicationPath = System.Windows.Application.ResourceAssembly.Location;
                    jumpList.JumpItems.Add(jt);
                    jumpList.Apply();
                }
                catch (Exception)
                {
                }
            }

        }

        /// <summary>
        /// Mirrors the current selection onto the ribbon: line and column, font size, underline,
        /// bold, italic, alignment, list toggles, then undo/redo. In a mixed selection
        /// GetPropertyValue returns DependencyProperty.UnsetValue and the casts on it throw. The
        /// outer catch then skips the remaining toggles, but undo/redo still update because they
        /// sit after it.
        /// </summary>
        public void RichTextBoxExt_SelectionChangedEnded(RichTextBox rtb)
        {
            try
            {
                richTextBox1.SelectionBrush = defaultSelectionBrush; // We may need this to be reset after some stuff
                try
                {
                    // Member the current font size
                    statusLabel.Content = "Line: " + RichTextBoxExt.CurrentLine(richTextBox1) + ", Col: " + RichTextBoxExt.ColumnNumber(richTextBox1);
                    // The size box handler is detached while code changes the box, so selecting
                    // the current size does not apply it back to the selection and steal focus.
                    // The inner catch sits before the re-attach, so the handler comes back even
                    // when the size lookup throws.
                    FontSizeBox.SelectionChanged -= new SelectionChangedEventHandler(FontSizeBox_SelectionChanged);
                    try
                    {
                        object fontSize = richTextBox1.Selection.GetPropertyValue(TextElement.FontSizeProperty);
                        // Items are boxed doubles 1 to 72 and Contains compares by value, so 12 is
                        // found. 10.5 is not: the box first selects 10, its floor, then inserts
                        // 10.5 just after it, keeping the list ascending. If the floor is absent
                        // too, as with 80, nothing gets selected, SelectedIndex is -1 and the new
                        // size goes to the top.
                        if (!FontSizeBox.Items.Contains(fontSize))
                        {
                            FontSizeBox.SelectedValue = Math.Floor((double)fontSize);
                            FontSizeBox.Items.Insert(FontSizeBox.SelectedIndex + 1, fontSize);
                        }
                        // Selects the exact size, whether it was already listed or was just
                        // inserted.
                        FontSizeBox.SelectedValue = fontSize;
                    }
                    catch (Exception)
                    {
                    }
                    FontSizeBox.SelectionChanged += new SelectionChangedEventHandler(FontSizeBox_SelectionChanged);
                }
                catch (Exception)
                {
                }

                // An empty collection means no decoration. Any decoration at all, not only
                // underline, checks the Underline toggle.
                TextDecorationCollection tdc = (TextDecorationCollection)richTextBox1.Selection.GetPropertyValue(Inline.TextDecorationsProperty);
                if (tdc.Count > 0)
                {
                    UnderlineBtn.IsChecked = true;
                }
                else
                {
                    UnderlineBtn.IsChecked = false;
                }

                // now bold
                FontWeight fw = (FontWeight)richTextBox1.Selection.GetPropertyValue(TextElement.FontWeightProperty);
                // Only exactly Bold checks the toggle; SemiBold or Black leave it unchecked.
                if (fw == FontWeights.Bold)
                {
                    BoldBtn.IsChecked = true;
                }
                else
                {
                    BoldBtn.IsChecked = false;
                }

                FontStyle fontStyle = (FontStyle)richTextBox1.Selection.GetPropertyValue(TextElement.FontStyleProperty);
                // Oblique text counts as not italic here.
                if (fontStyle == FontStyles.Italic)
                {
                    ItalicBtn.IsChecked = true;
                }
                else
                {
                    ItalicBtn.IsChecked = false;
                }

                TextAlignment ta = (TextAlignment)richTextBox1.Selection.GetPropertyValue(Block.TextAlignmentProperty);
                // Justify matches no case, so the three toggles keep their previous state.
                switch (ta)
                {
                    case TextAlignment.Center:
                        AlignLeftBtn.IsChecked = false;
                        AlignRightBtn.IsChecked = false;
                        AlignCenterBtn.IsChecked = true;
                        break;
                    case TextAlignment.Left:
                        AlignLeftBtn.IsChecked = true;
                        AlignRightBtn.IsChecked = false;
                        AlignCenterBtn.IsChecked = false;
                        break;
                    case TextAlignment.Right:
                        AlignLeftBtn.IsChecked = false;
                        AlignRightBtn.IsChecked = true;
                        AlignCenterBtn.IsChecked = false;
                        break;
                }

                // Finally the list
                RichTextBoxExt.ListType lt;
                // IsInList reports the list kind through lt; both list toggles are cleared when
                // the selection is in no list.
                if (RichTextBoxExt.IsInList(richTextBox1, out lt))
                {
                    switch (lt)
                    {
                        case RichTextBoxExt.ListType.Bullet:
                            OrderedBtn.IsChecked = false;
                            UnorderedBtn.IsChecked = true;
                            break;
                        case RichTextBoxExt.ListType.Ordered:
                            OrderedBtn.IsChecked = true;
                            UnorderedBtn.IsChecked = false;
                            break;
                    }
                }
                else
                {
                    OrderedBtn.IsChecked = false;
                    UnorderedBtn.IsChecked = false;
                }

            }
            catch (Exception)
            {
            }

            // Outside the try, so undo and redo availability follows the editor even when a
            // formatting read above threw.
            UndoBtn.IsEnabled = richTextBox1.CanUndo;
            RedoBtn.IsEnabled = richTextBox1.CanRedo;
        }

        /// <summary>
        /// Runs AskOnExit's optional save. e.Cancel is never set, so the window closes whichever
        /// answer is given.
        /// </summary>
        void MainWindow_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            AskOnExit();
        }

        public void richTextBox1_SelectionChanged(object sender, RoutedEventArgs e)
        {
        }

        void NewCommonBtn_Click(object sender, RoutedEventArgs e)
        {
            // AppNewBtn_Click owns the confirmation and the reset; the sender is passed as null.
            AppNewBtn_Click(null, e);
        }

        /// <summary>
        /// Opens a text, RTF or any file. Each filter plugin gets the path in turn: true moves to
        /// the next, false cancels the open, and an exception is shown and then treated like true.
        /// Only when every plugin lets it through is the file loaded by OpenFile, which picks RTF
        /// or text from the suffix, and added to the recent list.
        /// </summary>
        void OpenCommonBtn_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog d = new OpenFileDialog();
            // FilterIndex is one-based, so 1 preselects the Text Files entry.
            d.Filter = "Text Files (*.txt)|*.txt|Rich Text Files (*.rtf)|*.rtf|All Files (*.*)|*.*";
            d.FilterIndex = 1;
            d.ValidateNames = true;
            d.CheckFileExists = true;
            if (d.ShowDialog() == true)
            {
                if (d.FileName != "")
                {
                    // Special case - we need to intercept the opening command for some stuff

                    foreach (FileFilterPlugin p in PluginSystem.FilterPlugins)
                    {
                        try
                        {
                            if (p.ProcessFile(d.FileName))
                            {
                                continue; // The plugin ran OK and wants to continue
                            }
                        }
                        catch (Exception ex)
                        {
                            // The message joins the exception's ToString with its Message, and the
                            // caption names the failing plugin; the loop then goes on to the next
                            // plugin.
                            MessageBox.Show(ex.ToString() + ": " + ex.Message, "Error from " + p.Name);
                            continue;
                        }
                        // Reached only when ProcessFile returned false; the open is abandoned
                        // silently and nothing in the editor or title changes.
                        return; // If it returns false, we need to stop
                    }

                    OpenFile(d.FileName);
                    HandleRecentFile(d.FileName);
                    try
                    {
                        AppendDebugTitle();
                    }
                    catch (Exception)
                    {
                    }

                }
            }
        }

        /// <summary>
        /// Loads a path into the editor and records it as the current file. It runs no filter
        /// plugins and does not touch the recent list. Dialog callers do both themselves, while the
        /// recent-document double-click does neither.
        /// </summary>
        public void OpenFile(string file)
        {
            // The format is chosen only by a ".rtf" suffix, in any case. Every other name loads as
            // plain text.
            if (file.EndsWith(".rtf", StringComparison.OrdinalIgnoreCase))
            {
                CurrentFormat = GlobalFileFormat.RTF;
                RichTextBoxExt.LoadRTFFile(richTextBox1, file);

            }
            else
            {
                CurrentFormat = GlobalFileFormat.Text;
                RichTextBoxExt.LoadTextFile(richTextBox1, file);
            }
            // Set only after the load call returns; CurrentFormat above is already switched by
            // then.
            CurrentFile = file;
            FileInfo fi = new FileInfo(file);
            // Title and status use just the name and folder: C:\Docs\a.txt gives the title a.txt -
            // Notepad.NET and the status Opened a.txt from C:\Docs.
            this.Title = fi.Name + " - Notepad.NET";
            statusLabel.Content = "Opened " + fi.Name + " from " + fi.DirectoryName;
        }

        void SaveCommonBtn_Click(object sender, RoutedEventArgs e)
        {
            // Same as the application-menu Save.
            AppSaveBtn_Click(null, e);
        }

        /// <summary>
        /// Writes RTF when the chosen name ends in .rtf in any case, and plain text for every other
        /// name, including ones picked under All Files; export plugins are not consulted here. The
        /// path becomes CurrentFile with the matching CurrentFormat, so a later Save writes it the
        /// same way. The path is added to the recent list.
        /// </summary>
        void SaveAsCommonBtn_Click(object sender, RoutedEventArgs e)
        {
            SaveFileDialog d = new SaveFileDialog();
            d.Filter = "Text Files (*.txt)|*.txt|Rich Text Files (*.rtf)|*.rtf|All Files (*.*)|*.*";
            d.FilterIndex = 1;
            d.ValidateNames = true;
            if (d.ShowDialog() == true)
            {
                if (d.FileName != "")
                {
                    if (d.FileName.EndsWith(".rtf", StringComparison.OrdinalIgnoreCase))
                    {
                        CurrentFormat = GlobalFileFormat.RTF;
                        FileStream fs = new FileStream(d.FileName, FileMode.Create);
                        // A TextRange from ContentStart to ContentEnd covers the whole document
                        // with its formatting, whatever is selected.
                        new TextRange(this.richTextBox1.Document.ContentStart, richTextBox1.Document.ContentEnd).Save(fs, DataFormats.Rtf);
                        fs.Close();
                        fs.Dispose();
                    }
                    else
                    {
                        CurrentFormat = GlobalFileFormat.Text;
                        // File.WriteAllText writes the string from RichTextBoxExt.GetText as UTF-8
                        // without a byte order mark, replacing any existing file.
                        File.WriteAllText(d.FileName, RichTextBoxExt.GetText(richTextBox1));
                    }
                    CurrentFile = d.FileName;
                    FileInfo fi = new FileInfo(d.FileName);
                    this.Title = fi.Name + " - Notepad.NET";
                    statusLabel.Content = "Saved " + fi.Name + " to " + fi.DirectoryName;
                    HandleRecentFile(d.FileName);
                    try
                    {
                        AppendDebugTitle();
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        void AppNewBtn_Click(object sender, RoutedEventArgs e)
        {
            // The confirmation only guards a named file. No keeps the text, CurrentFile and the
            // title.
            if (CurrentFile != "")
            {
                if (MessageBox.Show("Are you sure you want to start a new file?", "Confirm", MessageBoxButton.YesNo) == MessageBoxResult.Yes)
                {
                    CurrentFile = "";
                    this.Title = "Untitled - Notepad.NET";
                    try
                    {
                        AppendDebugTitle();
                    }
                    catch (Exception)
                    {
                    }
                }
                else
                {
                    return;
                }
            }

            // Reached with no named file or after Yes. CurrentFile is now empty, so the next Save
            // goes to the text-only Save dialog, which sets the format again.
            CurrentFormat = GlobalFileFormat.None;
            RichTextBoxExt.ClearText(richTextBox1);
            // Clears formatting left on the empty selection, so new typing starts with the box's
            // own font, size and style.
            richTextBox1.Selection.ClearAllProperties();
            this.richTextBox1_SelectionChanged(richTextBox1, e);
        }

        /// <summary>
        /// Saves without a dialog when it can. A named RTF file is rewritten as RTF. Otherwise the
        /// first plugin that ends the path with its extension and can export writes it. Failing
        /// that, a Text file is rewritten as plain text, and None or Other go to Save As. An
        /// untitled document goes to the text-only Save dialog. Example: after notes.md is imported
        /// through an import-only plugin, the format is Other and no exporter matches, so Save
        /// opens Save As.
        /// </summary>
        void AppSaveBtn_Click(object sender, RoutedEventArgs e)
        {
            if (CurrentFile != "")
            {
                if (CurrentFormat == GlobalFileFormat.RTF)
                {
                    // FileMode.Create truncates an existing file, so the document fully replaces
                    // the old contents.
                    FileStream fs = new FileStream(CurrentFile, FileMode.Create);
                    new TextRange(this.richTextBox1.Document.ContentStart, richTextBox1.Document.ContentEnd).Save(fs, DataFormats.Rtf);
                    FileInfo fi = new FileInfo(CurrentFile);
                    this.Title = fi.Name + " - Notepad.NET";
                    statusLabel.Content = "Saved " + fi.Name + " to " + fi.DirectoryName;
                    fs.Close();
                    fs.Dispose();
                }
                else
                {
                    // Look through for the plugin
                    foreach (dynamic plugin in PluginSystem.ImportExportPlugins)
                    {
                        // This suffix test is case-sensitive: a plugin extension of .md matches
                        // notes.md but not NOTES.MD. The plugin's type must be Export or Both.
                        if (CurrentFile.EndsWith(plugin.FileExtension) && ((int)plugin.PluginType == (int)FileImportExportPluginType.Export || (int)plugin.PluginType == (int)FileImportExportPluginType.Both))
                        {
                            // The plugin writes the file itself; returning here skips the title
                            // and status updates that the other branches make.
                            plugin.Export(CurrentFile, richTextBox1);
                            return;
                        }
                    }

                    // A format of None or Other with no matching plugin is saved through Save As.
                    if (CurrentFormat == GlobalFileFormat.Text)
                    {
                        File.WriteAllText(CurrentFile, RichTextBoxExt.GetText(richTextBox1));
                        FileInfo fi = new FileInfo(CurrentFile);
                        this.Title = fi.Name + " - Notepad.NET";
                        statusLabel.Content = "Saved " + fi.Name + " to " + fi.DirectoryName;
                    }
                    else
                    {
                        // Save As then picks RTF or text from the new name's suffix and resets
                        // CurrentFormat to match.
                        SaveAsCommonBtn_Click(null, e);
                    }
                }


            }
            else
            {
                // An untitled document is saved through the text-only dialog, so its first plain
                // Save is written as text.
                TextFileSavBtn_Click(null, e);
            }
        }

        void AppExitBtn_Click(object sender, RoutedEventArgs e)
        {
            Application.Current.Shutdown();
        }

        /// <summary>
        /// The prompt depends only on CurrentFile being set, not on whether the text changed;
        /// untitled work gets no prompt. Yes runs the normal Save with null sender and args, and
        /// the Save paths it can reach never read either argument.
        /// </summary>
        void AskOnExit()
        {
            // Only ask if a file is open
            if (CurrentFile != "")
            {
                if (MessageBox.Show("You have a file opened. Would you like to save changes?", "Opened File", MessageBoxButton.YesNo) == MessageBoxResult.Yes)
                {
                    AppSaveBtn_Click(null, null);
                }
            }
        }

        void FontNameBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // A typed name that is not in the list clears the selection and adds no item.
            if (e.AddedItems.Count > 0)
            {
                // The font is set on the whole RichTextBox, not applied to the selection, so it
                // changes every run that has no font family of its own.
                richTextBox1.FontFamily = (FontFamily)e.AddedItems[0];
            }
        }

        /// <summary>
        /// Click fires after the toggle has flipped IsChecked, so the new checked state decides the
        /// weight.
        /// </summary>
        void BoldBtn_Click(object sender, RoutedEventArgs e)
        {
            //we check to see if the toggle button is toggled
            if (BoldBtn.IsChecked == true)
            {
                //change the selected text to Bold
                richTextBox1.Selection.ApplyPropertyValue(TextElement.FontWeightProperty, FontWeights.Bold);
            }
            else
            {
                //change the selected text to Normal
                richTextBox1.Selection.ApplyPropertyValue(TextElement.FontWeightProperty, FontWeights.Normal);
            }

        }

        void ItalicBtn_Click(object sender, RoutedEventArgs e)
        {
            //we check to see if the toggle button is toggled
            if (ItalicBtn.IsChecked == true)
            {
                //change the selected text to Italic
                richTextBox1.Selection.ApplyPropertyValue(TextElement.FontStyleProperty, FontStyles.Italic);
            }
            else
            {
                //change the selected text to Normal
                richTextBox1.Selection.ApplyPropertyValue(TextElement.FontStyleProperty, FontStyles.Normal);
            }
        }

        /// <summary>
        /// A null value clears the selection's text decorations entirely, so other decorations go
        /// along with underline when the toggle is turned off.
        /// </summary>
        void UnderlineBtn_Click(object sender, RoutedEventArgs e)
        {
            //we check to see if the toggle button is toggled
            if (UnderlineBtn.IsChecked == true)
            {
                //underline the selected text
                richTextBox1.Selection.ApplyPropertyValue(Inline.TextDecorationsProperty, TextDecorations.Underline);
            }
            else
            {
                //remove the underline from the selected text
                richTextBox1.Selection.ApplyPropertyValue(Inline.TextDecorationsProperty, null);
            }
        }

        /// <summary>
        /// RTF-only open with the same filter-plugin gate as the common open. It then loads as RTF
        /// whatever the typed name's suffix, and adds the file to the recent list.
        /// </summary>
        void RTFOpnBtn_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog d = new OpenFileDialog();
            d.Filter = "Rich Text Files (*.rtf)|*.rtf";
            d.FilterIndex = 1;
            d.ValidateNames = true;
            d.CheckFileExists = true;
            if (d.ShowDialog() == true)
            {
                if (d.FileName != "")
                {
                    foreach (FileFilterPlugin p in PluginSystem.FilterPlugins)
                    {
                        try
                        {
                            if (p.ProcessFile(d.FileName))
                            {
                                continue; // The plugin ran OK and wants to continue
                            }
                        }
                        catch (Exception ex)
                        {
                            MessageBox.Show(ex.ToString() + ": " + ex.Message, "Error from " + p.Name);
                            continue;
                        }
                        return; // If it returns false, we need to stop
                    }

                    CurrentFormat = GlobalFileFormat.RTF;
                    RichTextBoxExt.LoadRTFFile(richTextBox1, d.FileName);
                    CurrentFile = d.FileName;
                    FileInfo fi = new FileInfo(d.FileName);
                    this.Title = fi.Name + " - Notepad.NET";
                    statusLabel.Content = "Opened " + fi.Name + " from " + fi.DirectoryName;
                    HandleRecentFile(d.FileName);
                    try
                    {
                        AppendDebugTitle();
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Text-only open. Its filter loop is written differently from the other open handlers but
        /// behaves the same: false cancels, and an exception is shown before the next plugin runs.
        /// </summary>
        void TextFileOpnBtn_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog d = new OpenFileDialog();
            d.Filter = "Text Files (*.txt)|*.txt";
            d.FilterIndex = 1;
            d.ValidateNames = true;
            d.CheckFileExists = true;
            if (d.ShowDialog() == true)
            {
                if (d.FileName != "")
                {
                    foreach (FileFilterPlugin p in PluginSystem.FilterPlugins)
                    {
                        try
                        {
                            if (!p.ProcessFile(d.FileName))
                            {
                                return;
                            }
                        }
                        catch (Exception ex)
                        {
                            MessageBox.Show(ex.ToString() + ": " + ex.Message, "Error from " + p.Name);
                        }
                    }

                    CurrentFormat = GlobalFileFormat.Text;
                    RichTextBoxExt.LoadTextFile(richTextBox1, d.FileName);
                    CurrentFile = d.FileName;
                    FileInfo fi = new FileInfo(d.FileName);
                    this.Title = fi.Name + " - Notepad.NET";
                    statusLabel.Content = "Opened " + fi.Name + " from " + fi.DirectoryName;
                    HandleRecentFile(d.FileName);
                    try
                    {
                        AppendDebugTitle();
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Appends a path to the recent list, keeping five entries at most. Each path is written
        /// followed by a newline, so the split yields one extra empty element. Five paths give six
        /// elements; a sixth path gives seven, which exceeds six and drops the oldest line. A path
        /// already listed stays where it is and is not moved to the end.
        /// </summary>
        public void HandleRecentFile(string file)
        {
            try
            {
                // The list lives beside the executable (see InitializeNotepad). An empty file is
                // created first so that the read below succeeds. All IO errors are ignored, so a
                // read-only install folder simply disables the list.
                if (!File.Exists(RecentFilesFile))
                {
                    File.WriteAllText(RecentFilesFile, "");
                }
                string currentRecents = File.ReadAllText(RecentFilesFile);

                // A path counts as present only when a whole line of the list equals it.
                if (!currentRecents.Split(new String[] { Environment.NewLine }, StringSplitOptions.None).Contains(file))
                {
                    currentRecents += file + Environment.NewLine;
                    string[] arrLines = currentRecents.Split(new String[] { Environment.NewLine }, StringSplitOptions.None);
                    if (arrLines.Length > 6)
                    {
                        // Replace removes every occurrence of the first line, which the check above
                        // lists only once.
                        currentRecents = currentRecents.Replace(arrLines[0] + Environment.NewLine, "");
                    }

                    File.WriteAllText(RecentFilesFile, currentRecents);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Save dialog limited to .txt. It always writes plain text and switches CurrentFormat to
        /// Text, so a document that came from RTF is saved as text from then on. Unlike Save As it
        /// does not update the recent list.
        /// </summary>
        void TextFileSavBtn_Click(object sender, RoutedEventArgs e)
        {
            SaveFileDialog d = new SaveFileDialog();
            d.Filter = "Text Files (*.txt)|*.txt";
            d.FilterIndex = 1;
            d.ValidateNames = true;
            if (d.ShowDialog() == true)
            {
                if (d.FileName != "")
                {
                    CurrentFormat = GlobalFileFormat.Text;
                    File.WriteAllText(d.FileName, RichTextBoxExt.GetText(richTextBox1));
                    CurrentFile = d.FileName;
                    FileInfo fi = new FileInfo(d.FileName);
                    this.Title = fi.Name + " - Notepad.NET";
                    statusLabel.Content = "Saved " + fi.Name + " to " + fi.DirectoryName;
                    try
                    {
                        AppendDebugTitle();
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Writes the whole document as RTF and makes the chosen path the current RTF file; the
        /// recent list is not updated here.
        /// </summary>
        void RTFSavBtn_Click(object sender, RoutedEventArgs e)
        {
            SaveFileDialog d = new SaveFileDialog();
            d.Filter = "Rich Text Files (*.rtf)|*.rtf";
            d.FilterIndex = 1;
            d.ValidateNames = true;
            if (d.ShowDialog() == true)
            {
                if (d.FileName != "")
                {
                    CurrentFormat = GlobalFileFormat.RTF;
                    FileStream fs = new FileStream(d.FileName, FileMode.Create);
                    new TextRange(this.richTextBox1.Document.ContentStart, richTextBox1.Document.ContentEnd).Save(fs, DataFormats.Rtf);
                    CurrentFile = d.FileName;
                    FileInfo fi = new FileInfo(d.FileName);
                    this.Title = fi.Name + " - Notepad.NET";
                    statusLabel.Content = "Saved " + fi.Name + " to " + fi.DirectoryName;
                    fs.Close();
                    fs.Dispose();
                    try
                    {
                        AppendDebugTitle();
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        public void AppendDebugTitle()
        {
        }

        /// <summary>
        /// Applies the chosen size to the selection and returns focus to the editor.
        /// RichTextBoxExt_SelectionChangedEnded detaches this handler while it changes the box, so
        /// those updates do not land here. AddedItems[0] is a boxed double, either from the 1 to 72
        /// list or one the selection handler inserted.
        /// </summary>
        void FontSizeBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            richTextBox1.Selection.ApplyPropertyValue(TextElement.FontSizeProperty, (double)e.AddedItems[0]);
            richTextBox1.Focus();
        }

        /// <summary>
        /// Each alignment button sets all three toggles itself, so they act as a group with exactly
        /// one checked, then aligns every paragraph the selection touches.
        /// </summary>
        void AlignRightBtn_Click(object sender, RoutedEventArgs e)
        {
            AlignRightBtn.IsChecked = true;
            AlignLeftBtn.IsChecked = false;
            AlignCenterBtn.IsChecked = false;
            richTextBox1.Selection.ApplyPropertyValue(Block.TextAlignmentProperty, TextAlignment.Right);
        }

        void AlignLeftBtn_Click(object sender, RoutedEventArgs e)
        {
            AlignLeftBtn.IsChecked = true;
            AlignRightBtn.IsChecked = false;
            AlignCenterBtn.IsChecked = false;
            richTextBox1.Selection.ApplyPropertyValue(Block.TextAlignmentProperty, TextAlignment.Left);
        }

        void AlignCenterBtn_Click(object sender, RoutedEventArgs e)
        {
            AlignCenterBtn.IsChecked = true;
            AlignLeftBtn.IsChecked = false;
            AlignRightBtn.IsChecked = false;
            richTextBox1.Selection.ApplyPropertyValue(Block.TextAlignmentProperty, TextAlignment.Center);
        }

        /// <summary>
        /// Moves the caret from the document start one insertion position at a time, as many times
        /// as the plain text has characters. At each stop it tries the first suggestion for a
        /// spelling error there, then runs CorrectSpellingError at the caret. The caret is restored
        /// to its old position at the end.
        /// </summary>
        void Spellcheckbtn_Click(object sender, RoutedEventArgs e)
        {
            String all_text = RichTextBoxExt.GetText(richTextBox1);

            TextPointer oldTp = richTextBox1.CaretPosition;
            richTextBox1.CaretPosition = richTextBox1.Document.ContentStart;

            for (int pos = 0; pos < all_text.Length; pos++)
            {

                TextPointer newTp = richTextBox1.CaretPosition.GetNextInsertionPosition(LogicalDirection.Forward);
                // At ContentEnd there is no next position; the loop keeps counting but the caret
                // stops moving.
                if (newTp == null)
                {
                    continue;
                }
                richTextBox1.CaretPosition = newTp;// Set the position to our new pointer

                // An empty Background-priority Invoke makes the dispatcher run all queued work of
                // higher priority first, so the UI catches up with the caret move before the error
                // is queried.
                Application.Current.Dispatcher.Invoke(
                        DispatcherPriority.Background,
                        new ThreadStart(delegate { })
                );
                // GetSpellingError returns null where there is no error; error.Suggestions then
                // throws and the catch moves on, as First() does on an empty suggestion list.
                SpellingError error = this.richTextBox1.GetSpellingError(newTp);
                try
                {
                    String suggested = error.Suggestions.First();
                    error.Correct(suggested);
                }
                catch (Exception)
                {
                    // The suggestion wasn't the best, apparently
                }

                EditingCommands.CorrectSpellingError.Execute(null, richTextBox1);
            }

            richTextBox1.CaretPosition = oldTp;
        }

        /// <summary>
        /// Startup order: InitializeNotepad, then one Background-priority block that fills the
        /// lists and menus while the progress bar advances in quarters, then the bar is hidden and
        /// any command-line file is opened. Invoke called on the UI thread does not return until
        /// the block has run, so all of it is finished before the command-line file loads.
        /// </summary>
        void Window_Loaded(object sender, RoutedEventArgs e)
        {
            InitializeNotepad();

            this.Dispatcher.Invoke((EmptyDelegate)delegate
          {
              statusLabel.Content = "Loading Fonts...";
              statusPBar.Maximum = 100;
              statusPBar.Value = 0;
              // Items are FontFamily objects from the system font list;
              // FontNameBox_SelectionChanged casts them back.
              FontNameBox.ItemsSource = Fonts.SystemFontFamilies;
              // Sizes 1 through 72 are added as doubles, with the dispatcher pumped after each so
              // the window repaints while the list fills.
              for (double i = 1; i < 73; i++)
              {
                  FontSizeBox.Items.Add(i);
                  // Refresh the UI. For some reason, we need to do this on this thread!
                  Application.Current.Dispatcher.Invoke(
                        DispatcherPriority.Background,
                        new ThreadStart(delegate { })
                   );
              }
              FontNameBox.SelectedValue = richTextBox1.FontFamily;
              // Matches a list entry only when the editor's FontSize is a whole number from 1 to
              // 72; otherwise nothing is preselected.
              FontSizeBox.SelectedValue = richTextBox1.FontSize;

              statusLabel.Content = "Loading SyntaxHighlighters...";
              statusPBar.Value += 25;
              // None is listed first; SyntaxHighlightBox_SelectionChanged treats that entry as a
              // request to clear highlighting.
              SyntaxHighlightBox.Items.Add(new ComboBoxItem() { Content = "None" });
              foreach (string item in SyntaxHighlighterProvider.GetLanguages())
              {
                  SyntaxHighlightBox.Items.Add(new ComboBoxItem() { Content = item });
              }

              // Get the recent file list as well
              statusLabel.Content = "Loading Recent Documents...";
              statusPBar.Value += 25;
              try
              {
                  // Read in each line from that file and put it into the RecentDocsList control
                  string[] recent_documents = File.ReadAllLines(RecentFilesFile);

                  // ReadAllLines drops the final newline, so the empty element that
                  // HandleRecentFile's split sees never becomes an entry; each line shows the file
                  // name and the full path.
                  foreach (string file in recent_documents)
                  {
                      FileInfo fileinfo = new FileInfo(file);
                      RecentDocListItem item = new RecentDocListItem();

                      item.label1.Content = fileinfo.Name;
                      item.label2.Content = fileinfo.FullName;
                      RecentDocsList.Items.Add(item);
                      // Double-clicking an entry first offers to save the open file, then loads
                      // the path through OpenFile, or reports that the file is gone.
                      item.MouseDoubleClick += delegate(object sn, MouseButtonEventArgs e2)
                      {
                          // Make sure to check if need to save for the current file
                          AskOnExit();
                          if (File.Exists(file))
                          {
                              OpenFile(file);
                              return;
                          }

                          MessageBox.Show("This file no longer exist!");
                      };
                  }
              }
              catch (Exception)
              {
                  // We probably don't have a recent file list yet... it doesn't exist.
              }

              statusLabel.Content = "Loading Plugins...";
              statusPBar.Value += 25;

              // Each plugin gets one menu item per direction it supports: Import goes into
              // ImportBtn, Export into ExportBtn, Both into each. The handlers capture the dynamic
              // plugin and build the dialog filter from its FileDescription and FileExtension, so
              // Markdown and .md give Markdown (.md)|*.md. A PluginType outside the three cases
              // adds no item.
              foreach (dynamic plugin in PluginSystem.ImportExportPlugins)
              {
                  switch ((int)plugin.PluginType)
                  {
                      case (int)FileImportExportPluginType.Import:
                          RibbonApplicationMenuItem import = new RibbonApplicationMenuItem();
                          import.ImageSource = plugin.FileIcon;
                          import.Header = plugin.FileDescription + " (" + plugin.FileExtension + ")";
                          import.Click += delegate(object sender2, RoutedEventArgs e2)
                          {
                              OpenFileDialog d = new OpenFileDialog();
                              d.Filter = plugin.FileDescription + " (" + plugin.FileExtension + ")|*" + plugin.FileExtension;
                              d.FilterIndex = 1;
                              d.ValidateNames = true;
                              d.CheckFileExists = true;
                              if (d.ShowDialog() == true)
                              {
                                  if (d.FileName != "")
                                  {
                                      // Special case - we need to intercept the opening command for some stuff

                                      foreach (FileFilterPlugin p in PluginSystem.FilterPlugins)
                                      {
                                          try
                                          {
                                              if (!p.ProcessFile(d.FileName))
                                              {
                                                  return;
                                              }
                                          }
                                          catch (Exception ex)
                                          {
                                              MessageBox.Show(ex.ToString() + ": " + ex.Message, "Error from " + p.Name);
                                          }
                                      }

                                      // Other makes a later Save look for an export plugin by
                                      // extension and fall back to Save As. Imports do not update
                                      // the recent list.
                                      CurrentFormat = GlobalFileFormat.Other;
                                      plugin.Import(d.FileName, richTextBox1);
                                      CurrentFile = d.FileName;
                                      FileInfo fi = new FileInfo(d.FileName);
                                      this.Title = fi.Name + " - Notepad.NET";
                                      statusLabel.Content = "Opened " + fi.Name + " from " + fi.DirectoryName;
                                      try
                                      {
                                          AppendDebugTitle();
                                      }
                                      catch (Exception)
                                      {
                                      }
                                  }
                              }
                          };
                          ImportBtn.Items.Add(import);
                          break;
                      case (int)FileImportExportPluginType.Export:
                          RibbonApplicationMenuItem export = new RibbonApplicationMenuItem();
                          export.ImageSource = plugin.FileIcon;
                          export.Header = plugin.FileDescription + " (" + plugin.FileExtension + ")";
                          export.Click += delegate(object sender2, RoutedEventArgs e2)
                          {
                              SaveFileDialog d = new SaveFileDialog();
                              d.Filter = plugin.FileDescription + " (" + plugin.FileExtension + ")|*" + plugin.FileExtension;
                              d.FilterIndex = 1;
                              d.ValidateNames = true;
                              if (d.ShowDialog() == true)
                              {
                                  if (d.FileName != "")
                                  {
                                      // The exported file becomes the current one, so a later Save
                                      // rewrites it through the same plugin, because that plugin
                                      // can export.
                                      CurrentFormat = GlobalFileFormat.Other;
                                      plugin.Export(d.FileName, richTextBox1);
                                      CurrentFile = d.FileName;
                                      FileInfo fi = new FileInfo(d.FileName);
                                      this.Title = fi.Name + " - Notepad.NET";
                                      statusLabel.Content = "Saved " + fi.Name + " to " + fi.DirectoryName;
                                      try
                                      {
                                          AppendDebugTitle();
                                      }
                                      catch (Exception)
                                      {
                                      }
                                  }
                              }
                          };
                          ExportBtn.Items.Add(export);
                          break;
                      // Builds the same import and export items as the two cases above, one in
                      // each menu.
                      case (int)FileImportExportPluginType.Both:
                          // Its both!
                          RibbonApplicationMenuItem import2 = new RibbonApplicationMenuItem();
                          import2.ImageSource = plugin.FileIcon;
                          import2.Header = plugin.FileDescription + " (" + plugin.FileExtension + ")";
                          import2.Click += delegate(object sender2, RoutedEventArgs e2)
                          {
                              OpenFileDialog d = new OpenFileDialog();
                              d.Filter = plugin.FileDescription + " (" + plugin.FileExtension + ")|*" + plugin.FileExtension;
                              d.FilterIndex = 1;
                              d.ValidateNames = true;
                              d.CheckFileExists = true;
                              if (d.ShowDialog() == true)
                              {
                                  if (d.FileName != "")
                                  {
                                      // Special case - we need to intercept the opening command for some stuff

                                      foreach (FileFilterPlugin p in PluginSystem.FilterPlugins)
                                      {
                                          try
                                          {
                                              if (!p.ProcessFile(d.FileName))
                                              {
                                                  return;
                                              }
                                          }
                                          catch (Exception ex)
                                          {
                                              MessageBox.Show(ex.ToString() + ": " + ex.Message, "Error from " + p.Name);
                                          }
                                      }

                                      CurrentFormat = GlobalFileFormat.Other;
                                      plugin.Import(d.FileName, richTextBox1);
                                      CurrentFile = d.FileName;
                                      FileInfo fi = new FileInfo(d.FileName);
                                      this.Title = fi.Name + " - Notepad.NET";
                                      statusLabel.Content = "Opened " + fi.Name + " from " + fi.DirectoryName;
                                      try
                                      {
                                          AppendDebugTitle();
                                      }
                                      catch (Exception)
                                      {
                                      }
                                  }
                              }
                          };
                          ImportBtn.Items.Add(import2);
                          RibbonApplicationMenuItem export2 = new RibbonApplicationMenuItem();
                          export2.ImageSource = plugin.FileIcon;
                          export2.Header = plugin.FileDescription + " (" + plugin.FileExtension + ")";
                          export2.Click += delegate(object sender2, RoutedEventArgs e2)
                          {
                              SaveFileDialog d = new SaveFileDialog();
                              d.Filter = plugin.FileDescription + " (" + plugin.FileExtension + ")|*" + plugin.FileExtension;
                              d.FilterIndex = 1;
                              d.ValidateNames = true;
                              if (d.ShowDialog() == true)
                              {
                                  if (d.FileName != "")
                                  {
                                      CurrentFormat = GlobalFileFormat.Other;
                                      plugin.Export(d.FileName, richTextBox1);
                                      CurrentFile = d.FileName;
                                      FileInfo fi = new FileInfo(d.FileName);
                                      this.Title = fi.Name + " - Notepad.NET";
                                      statusLabel.Content = "Saved " + fi.Name + " to " + fi.DirectoryName;
                                      try
                                      {
                                          AppendDebugTitle();
                                      }
                                      catch (Exception)
                                      {
                                      }
                                  }
                              }
                          };
                          ExportBtn.Items.Add(export2);

                          break;
                  }
              }

              statusLabel.Content = "Ready";
              statusPBar.Value = 100;
              // The editor is cleared at the end of loading, before any command-line file is
              // opened below.
              RichTextBoxExt.ClearText(richTextBox1);
          }, DispatcherPriority.Background);

            // Runs once the Invoke has finished, so the bar is reset from 100 and hidden right
            // away.
            statusPBar.Value = 0;
            statusPBar.Visibility = Visibility.Hidden;

            // Only the first argument is used. Files opened this way skip the filter plugins and
            // the recent list. The .txt and .rtf cases set the title but not the status text.
            if (App.CommandlineArgs != null && App.CommandlineArgs.Length > 0)
            {
                // The first arg is the file
                string file = App.CommandlineArgs[0];
                try
                {
                    FileInfo fi = new FileInfo(file);
                    this.CurrentFile = file;
                    // The extension match ignores case. Any other extension goes to import
                    // plugins, and if none can import it the file name is reset.
                    switch (fi.Extension.ToLowerInvariant())
                    {
                        case ".txt":
                            CurrentFormat = GlobalFileFormat.Text;
                            RichTextBoxExt.LoadTextFile(richTextBox1, file);
                            this.Title = fi.Name + " - Notepad.NET";
                            try
                            {
                                AppendDebugTitle();
                            }
                            catch (Exception)
                            {
                            }
                            return;
                        case ".rtf":
                            CurrentFormat = GlobalFileFormat.RTF;
                            RichTextBoxExt.LoadRTFFile(richTextBox1, file);
                            this.Title = fi.Name + " - Notepad.NET";
                            try
                            {
                                AppendDebugTitle();
                            }
                            catch (Exception)
                            {
                            }
                            return;
                        default:
                            // Lets try to find it in a plugin
                            foreach (dynamic plugin in PluginSystem.ImportExportPlugins)
                            {
                                // Unlike the switch above, this suffix test is case-sensitive, so
                                // README.MD does not match a plugin extension of .md.
                                // CurrentFormat is left as it was, unlike menu imports, which set
                                // Other.
                                if (CurrentFile.EndsWith(plugin.FileExtension) && ((int)plugin.PluginType == (int)FileImportExportPluginType.Import || (int)plugin.PluginType == (int)FileImportExportPluginType.Both))
                                {
                                    plugin.Import(CurrentFile, richTextBox1);
                                    this.Title = fi.Name + " - Notepad.NET";
                                    try
                                    {
                                        AppendDebugTitle();
                                    }
                                    catch (Exception)
                                    {
                                    }

                                    return;
                                }
                            }

                            // No plugin matched: the name is dropped and a message is shown, and
                            // the editor keeps the text cleared during loading.
                            CurrentFile = "";
                            MessageBox.Show("Unknown file format for " + file);
                            break;
                    }
                }
                catch (Exception ex)
                {
                    // Failures from FileInfo or any loader land here, so CurrentFile set above is
                    // reset before the message.
                    CurrentFile = "";
                    MessageBox.Show("Could not open " + file + ": " + ex.Message);
                }
            }
        }

        void UnorderedBtn_Click(object sender, RoutedEventArgs e)
        {
            // The list toggles are not set here; RichTextBoxExt_SelectionChangedEnded derives them
            // from IsInList on the next update.
            EditingCommands.ToggleBullets.Execute(null, richTextBox1);
        }

        void OrderedBtn_Click(object sender, RoutedEventArgs e)
        {
            EditingCommands.ToggleNumbering.Execute(null, richTextBox1);
        }

        /// <summary>
        /// Does nothing unless the application was installed through ClickOnce. The completion
        /// handler removes itself first, so each check's handler runs once and does not pile up
        /// across checks. The size shown is bytes divided by 1024 twice and rounded to two places,
        /// so 3,670,016 bytes shows as 3.5.
        /// </summary>
        void checkupdatebtn_Click(object sender, RoutedEventArgs e)
        {

            if (ApplicationDeployment.IsNetworkDeployed)
            {
                ApplicationDeployment ad = ApplicationDeployment.CurrentDeployment;
                CheckForUpdateCompletedEventHandler handler = null;
                handler = delegate(object sender2, CheckForUpdateCompletedEventArgs e2)
                {
                    ad.CheckForUpdateCompleted -= handler;
                    if (e2.UpdateAvailable)
                    {
                        statusLabel.Content = e2.AvailableVersion.ToString() + " is now available.";
                        // Ask to update
                        if (MessageBox.Show("Notepad.NET " + e2.AvailableVersion.ToString() + " is now available. It is recommended that you save your work and update." + Environment.NewLine +
                                            "The update is " + Math.Round(((e2.UpdateSizeBytes / 1024.0) / 1024.0),2) + " mbs." + Environment.NewLine + "Would you like to update?" + Environment.NewLine +
                                            "Note: If you have not saved your work, press No and save it and then run the update check again.", "Update to " + e2.AvailableVersion.ToString(), MessageBoxButton.YesNo,MessageBoxImage.Question) == MessageBoxResult.Yes)
                        {
                            // The button stays disabled once the user accepts; UpdateDialog gets
                            // the check result by reference and runs modally.
                            checkupdatebtn.IsEnabled = false;
                            UpdateDialog dia = new UpdateDialog(ref e2);
                            dia.ShowInTaskbar = false;
                            dia.ShowActivated = true;
                            dia.ShowDialog();

                        }

                    }
                    else
                    {
                        statusLabel.Content = "No update found!";
                    }
                };
                ad.CheckForUpdateCompleted += handler;
                statusLabel.Content = "Checking for updates...";
                ad.CheckForUpdateAsync();
            }
        }

        void PrintBtn_Click(object sender, RoutedEventArgs e)
        {
            PrintDialog d = new PrintDialog();
            DocumentPaginator dp = RichTextBoxExt.GetPaginator(richTextBox1);
            // ComputePageCount runs synchronously, so PageCount is final when it caps the dialog's
            // range; a three-page document allows pages 1 to 3.
            dp.ComputePageCount();
            d.MinPage = 1;
            d.MaxPage = (uint)dp.PageCount;
            d.UserPageRangeEnabled = true;
            if (d.ShowDialog() == true)
            {
                try
                {
                    RichTextBoxExt.Print(richTextBox1, d.PrintQueue, d.PrintTicket);
                }
                catch (Exception ex)
                {
                    // Print failures are reported in a message box instead of propagating out of
                    // the handler.
                    MessageBox.Show(ex.Message, "Print Error - Notepad.NET");
                }
            }
        }

        void CopyBtn_Click(object sender, RoutedEventArgs e)
        {
            this.richTextBox1.Copy();
        }

        void PasteBtn_Click(object sender, RoutedEventArgs e)
        {
            this.richTextBox1.Paste();
        }

        void UndoBtn_Click(object sender, RoutedEventArgs e)
        {
            this.richTextBox1.Undo();
        }

        void RedoBtn_Click(object sender, RoutedEventArgs e)
        {
            richTextBox1.Redo();
        }

        /// <summary>
        /// Works as a toggle. If any window after the first is a FindDialog, it is closed and
        /// nothing else happens; otherwise a new modeless dialog opens centred on this window.
        /// Index 0 is skipped because it is taken to be this main window.
        /// </summary>
        void FindBtn_Click(object sender, RoutedEventArgs e)
        {
            // Check to make sure we don't have multiple of the find dialog loaded
            if (Application.Current.Windows.Count > 1)
            {
                for (int i = 1; i < Application.Current.Windows.Count; i++)
                {
                    if (Application.Current.Windows[i] is FindDialog)
                    {
                        Application.Current.Windows[i].Close();
                        return;
                    }
                }
            }

            MainWindow w = this;
            // this cannot be passed by ref, so a local copy of it is passed alongside the editor.
            FindDialog fd = new FindDialog(ref richTextBox1, ref w);
            fd.Owner = this;
            FindBtn.IsChecked = true;
            System.ComponentModel.CancelEventHandler handler = null;
            handler  = delegate(object sender2, System.ComponentModel.CancelEventArgs e2)
            {
                // Unchecks FindBtn however the dialog closes, then unsubscribes so the handler
                // cannot run twice.
                FindBtn.IsChecked = false;
                fd.Closing -= handler;
            };
            fd.Closing += handler;
            fd.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            fd.Show();
        }

        void IncreaseIndentBtn_Click(object sender, RoutedEventArgs e)
        {
            EditingCommands.IncreaseIndentation.Execute(null, richTextBox1);
        }

        void DecreaseIndentBtn_Click(object sender, RoutedEventArgs e)
        {
            EditingCommands.DecreaseIndentation.Execute(null, richTextBox1);
        }

        void SyntaxHighlightBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Items are ComboBoxItems and no SelectedValuePath is set, so SelectedValue is the
            // item itself and its Content is the language name.
            ComboBoxItem cboi = (ComboBoxItem)SyntaxHighlightBox.SelectedValue;
            switch ((string)cboi.Content)
            {
                case "None":
                    // Remove the highlighting
                    try
                    {
                        // Clearing selects the whole document, colours it black, lets
                        // RichTextBoxExt clear its highlighting, then collapses the selection to
                        // where the old selection ended. Any failure leaves the highlighting as it
                        // was.
                        TextPointer caretPosition = richTextBox1.Selection.End;
                        richTextBox1.SelectAll();
                        richTextBox1.Selection.ApplyPropertyValue(TextElement.ForegroundProperty, Brushes.Black);
                        RichTextBoxExt.ClearSyntaxHighlighting(richTextBox1);
                        richTextBox1.Selection.Select(caretPosition, caretPosition);
                    }
                    catch (Exception)
                    {
                    }
                    break;
                default:
                    // Any other entry is treated as a language name from
                    // SyntaxHighlighterProvider.GetLanguages.
                    RichTextBoxExt.ApplySyntaxHighlighting(richTextBox1, (String)cboi.Content);
                    break;
            }
        }

        void CopyAllBtn_Click(object sender, RoutedEventArgs e)
        {
            // Copies the whole document. The end of the old selection is kept so the selection can
            // collapse back there after the copy.
            TextPointer caretPosition = richTextBox1.Selection.End;
            richTextBox1.SelectAll();
            richTextBox1.Copy();
            richTextBox1.Selection.Select(caretPosition, caretPosition);
        }

        void CopyRTF_Click(object sender, RoutedEventArgs e)
        {
            RichTextBoxExt.CopyRTF(richTextBox1);
        }

        void InsertPictureSpltBtn_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog d = new OpenFileDialog();
            d.Filter = "Picture Files (*.jpg;*.png;*.bmp)|*.jpg;*.png;*.bmp";
            d.FilterIndex = 1;
            d.ValidateNames = true;
            d.CheckFileExists = true;
            if (d.ShowDialog() == true)
            {
                if (d.FileName != "")
                {
                    // InsertImageWindow gets the editor by ref and the chosen path; it is shown
                    // modally, topmost and fixed-size.
                    Windows.InsertImageWindow nimg = new Windows.InsertImageWindow(ref richTextBox1, d.FileName);
                    nimg.Owner = this;
                    nimg.ShowInTaskbar = false;
                    nimg.Topmost = true;
                    nimg.ResizeMode = ResizeMode.NoResize;
                    nimg.ShowDialog();
                }
            }
        }

        void PrintPreviewBtn_Click(object sender, RoutedEventArgs e)
        {
            // Modal preview of the editor, owned by this window, topmost and fixed-size.
            Windows.PrintPreview printPreview = new Windows.PrintPreview(richTextBox1);
            printPreview.Owner = this;
            printPreview.Topmost = true;
            printPreview.ResizeMode = ResizeMode.NoResize;
            printPreview.ShowInTaskbar = false;
            printPreview.ShowDialog();
        }

        void InsertTimeBtn_Click(object sender, RoutedEventArgs e)
        {
            // AppendText adds at the end of the document, not at the caret, in the current
            // culture's default date and time format.
            richTextBox1.AppendText(DateTime.Now.ToString());
        }

        void FullSpellcheckbtn_Click(object sender, RoutedEventArgs e)
        {
            Windows.SpellCheckDialog dialog = new Windows.SpellCheckDialog(ref richTextBox1);
            // With no spelling error the dialog has said so and closed itself, which takes it out
            // of the application's windows; a closed window cannot be shown.
            if (Application.Current.Windows.OfType<Window>().Contains(dialog))
            {
                dialog.Owner = this;
                dialog.ShowDialog();
            }
        }

        void PBinUpBtn_Click(object sender, RoutedEventArgs e)
        {
            // Modal window that gets the editor, centred on this window and kept on top.
            Windows.UploadPastebinWindow upload = new Windows.UploadPastebinWindow(richTextBox1);
            upload.Owner = this;
            upload.Topmost = true;
            upload.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            upload.ShowInTaskbar = false;
            upload.ShowDialog();
        }
    }
}
