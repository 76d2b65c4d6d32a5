/*
 * Extension methods that give a WPF RichTextBox line and column queries, text loading and copying,
 * printing, list detection and a debounced selection event that drives syntax highlighting. Init
 * starts a per-box timer that restarts on each selection change and, 650 ms after the last one,
 * raises SelectionChangedEnded on the UI thread if the caret's line or column moved.
 * ApplySyntaxHighlighting subscribes a handler to that event that recolours the lines queued by
 * Return presses plus the caret's line, detaching the main window's own handler during the pass.
 * CurrentLine and ColumnNumber store their results in the static fields _line and _col, which the
 * timer callback and the highlighter read right after calling them. The line helpers work on the
 * document's plain text split on '\n'.
 */
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Printing;
using System.Threading;
using System.Timers;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Ink;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Xps;
using System.Windows.Xps.Packaging;

namespace Notepad.NET
{
    public static class RichTextBoxExt
    {
        public delegate void SelectionChangedEndedHandler(System.Windows.Controls.RichTextBox rtb);
        /// <summary>
        /// Raised from Init's timer on the UI thread with the box whose selection settled; the
        /// event is static, so it is shared by every initialised box.
        /// </summary>
        public static event SelectionChangedEndedHandler SelectionChangedEnded;

        /// <summary>
        /// Set by Init and read by ApplySyntaxHighlighting to detach and reattach the window's
        /// handler, so Init must run first.
        /// </summary>
        private static MainWindow main = null;
        public static void Init(this System.Windows.Controls.RichTextBox rtb, MainWindow mw)
        {
            main = mw;

            var timer = new System.Timers.Timer();
            var running = false;
            timer.Interval = 650;
            timer.Enabled = false;
            // Caret position when the event was last raised, so a selection change that leaves the
            // caret where it was raises nothing.
            int last_line = 0;
            int last_col = 0;
            // Elapsed runs off the UI thread, so the check and the event go through
            // Dispatcher.Invoke at Send priority, which waits for them; running is reset so the
            // next selection change starts the timer afresh.
            timer.Elapsed += delegate (object sender, ElapsedEventArgs e)
            {
                running = false;
                timer.Stop();
                Application.Current.Dispatcher.Invoke(
                    System.Windows.Threading.DispatcherPriority.Send, 
                new ThreadStart(() =>
                {
                    if (SelectionChangedEnded != null)
                    {
                        if (last_line != rtb.CurrentLine() || (last_line == _line && last_col != rtb.ColumnNumber()))
                        {
                            SelectionChangedEnded.Invoke(rtb);
                            last_line = _line;
                            last_col = _col;
                        }
                    }
                }));
                GC.Collect();
            };
            // Every change either starts the timer or stops and restarts it, which resets the 650
            // ms countdown, so a burst of changes gives one Elapsed after the last.
            rtb.SelectionChanged += (object sender, RoutedEventArgs e) =>
            {
                if (running == false)
                {
                    running = true;
                    timer.Start();
                }
                else
                {
                    timer.Stop();
                    timer.Start();
                }
            };
            
            rtb.Unloaded += (object sender, RoutedEventArgs e) =>
            {
                timer.Stop();
            };
        }

        public static int GetLineIndex(this System.Windows.Controls.RichTextBox rtb, int line)
        {
            string[] str = rtb.GetText().Split('\n');
            int index = 0;
            for (var i = 0; i < line; i++)
            {
                index += str[i].Length;
            }

            return index;
        }

        public static int GetLineCount(this System.Windows.Controls.RichTextBox rtb)
        {
            try {
                // Split returns at least one element, so the result is at least 1 unless an
                // exception reaches the catch, which gives 0.
                return Math.Max(rtb.GetText().Split('\n').Length, 0);
            }
            catch(Exception ignore)
            {
                return 0;
            }
        }

        public static string GetLineText(this System.Windows.Controls.RichTextBox rtb, int line)
        {
            try
            {
                // Zero-based; any index outside the segments, negative included, gives null
                // instead of throwing.
                return rtb.GetText().Split('\n')[line];
            }
            catch (IndexOutOfRangeException ignore)
            {
                return null;
            }
        }

        /// <summary>
        /// Last value computed by ColumnNumber, read by Init's timer callback.
        /// </summary>
        private static int _col = 0;

        /// <summary>
        /// Keyword colouring runs before comment colouring, so comment colours are applied last on
        /// the line.
        /// </summary>
        private static void HighlightLine(this System.Windows.Controls.RichTextBox rtb, string lang, int line)
        {
            var highlighter = SyntaxHighlighterProvider.GetHighlighter(lang);
            highlighter.HighlightKeywords(ref rtb, line);
            highlighter.HighlightComments(ref rtb, line);
        }

        /// <summary>
        /// Non-null while highlighting is active; kept with linehandler because removing a handler
        /// needs the same delegate instance that was added.
        /// </summary>
        private static SelectionChangedEndedHandler syntaxhandler = null;
        
        public static KeyEventHandler linehandler = null;

        public static void ClearSyntaxHighlighting(this System.Windows.Controls.RichTextBox rtb)
        {
            if (syntaxhandler != null)
            {
                RichTextBoxExt.SelectionChangedEnded -= syntaxhandler;
                syntaxhandler = null;

                rtb.PreviewKeyDown -= linehandler;
                linehandler = null;
            }
        }

        /// <summary>
        /// A second call first removes the previous handlers, so only one highlighting set is
        /// attached at a time.
        /// </summary>
        public static void ApplySyntaxHighlighting(this System.Windows.Controls.RichTextBox rtb, string lang)
        {
            if (syntaxhandler != null)
            {
                rtb.ClearSyntaxHighlighting();
            }

            // Zero-based lines to recolour, shared by both closures: filled on Return and emptied
            // after each pass.
            List<int> linestohl = new List<int>();

            linehandler = (object o, KeyEventArgs e) =>
            {
                if (e.Key == Key.Return)
                {
                    // PreviewKeyDown runs before the newline is inserted, so CurrentLine() - 1 is
                    // the zero-based index of the line being finished.
                    linestohl.Add(rtb.CurrentLine() - 1);
                }
            };
            rtb.PreviewKeyDown += linehandler;
            
            
            syntaxhandler = (rt) =>
            {
                // The window's handler is detached for the pass and reattached at its end.
                RichTextBoxExt.SelectionChangedEnded -= main.RichTextBoxExt_SelectionChangedEnded;

                // The pass moves the selection, so the caret end is kept and restored as an empty
                // selection; setting black foreground on it keeps text typed there from taking the
                // last highlight colour.
                var tp = rtb.Selection.End;
                if(!linestohl.Contains(rtb.CurrentLine() - 1))linestohl.Add(_line - 1);

                foreach(var line in linestohl)
                {
                    rtb.HighlightLine(lang, line);
                }
                
                rtb.Selection.Select(tp, tp);
                rtb.Selection.ApplyPropertyValue(TextElement.ForegroundProperty, Brushes.Black);
                
                linestohl.Clear();
                RichTextBoxExt.SelectionChangedEnded += main.RichTextBoxExt_SelectionChangedEnded;
            };
            
            // The window's handler is detached while the loop below changes the selection and
            // reattached after it.
            RichTextBoxExt.SelectionChangedEnded += syntaxhandler;
            RichTextBoxExt.SelectionChangedEnded -= main.RichTextBoxExt_SelectionChangedEnded;
            int lines = rtb.GetLineCount();
            // Runs once per line: collapses the selection to its end and sets black foreground
            // there.
            for (var i = 0; i < lines; i++)
            {
                var tp = rtb.Selection.End;
                rtb.Selection.Select(tp, tp);
                rtb.Selection.ApplyPropertyValue(TextElement.ForegroundProperty, Brushes.Black);
            }
            RichTextBoxExt.SelectionChangedEnded += main.RichTextBoxExt_SelectionChangedEnded;
        }

        /// <summary>
        /// Saves the selection as RTF into memory, rewinds, reads it back as a string and puts it
        /// on the clipboard as RTF; any exception is swallowed, so failure is silent.
        /// </summary>
        public static void CopyRTF(this System.Windows.Controls.RichTextBox rtb)
        {
            try
            {
                using (var stream = new MemoryStream())
                {
                    // Save the selected range into our memory stream in "RTF" format.
                    // This format is both text and binary so we are going to have to read it as a 
                    // stream of bytes then convert those bytes to a string using ASCII
                    new TextRange(rtb.Selection.Start, rtb.Selection.End).Save(stream, DataFormats.Rtf);

                    // Now read the contents of the stream from the start as a string.
                    using (var reader = new StreamReader(stream))
                    {
                        // Move to the start of the stream so we read from the beginning.
                        stream.Position = 0;
                        Clipboard.SetText(reader.ReadToEnd(), TextDataFormat.Rtf);
                        reader.Close();
                    }
                    stream.Close();
                }
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// The image goes at the end of the caret's paragraph, not at the caret; with no paragraph
        /// at the selection start, a new one is added at the end of the document.
        /// </summary>
        public static void InsertImage(this System.Windows.Controls.RichTextBox rtb, Image img)
        {
            var para = rtb.Selection.Start.Paragraph;
            if (para == null)
            {
                para = new Paragraph();
                rtb.Document.Blocks.Add(para);
            }
            rtb.InsertImage(img, para);
        }

        public static void InsertImage(this System.Windows.Controls.RichTextBox rtb, Image img, Paragraph para)
        {
            para.Inlines.Add(img);
        }

        /// <summary>
        /// Plain text of the whole document, the source for the line helpers above.
        /// </summary>
        public static string GetText(this System.Windows.Controls.RichTextBox richTextBox)
        {
            TextRange documentTextRange = new TextRange(richTextBox.Document.ContentStart, richTextBox.Document.ContentEnd);
            string data = documentTextRange.Text;
            return data;
        }
        
        /// <summary>
        /// Steps over insertion positions from the document start, so index and length count
        /// positions rather than characters of GetText, and the caret is left where the walk
        /// stopped. Example: index 2, length 3: at i=1 start is two steps in, at i=4 end is five
        /// steps in. If the document ends first, start or end stays null.
        /// </summary>
        public static System.Windows.Documents.TextRange SelectText(this System.Windows.Controls.RichTextBox rtb, int index, int length, bool makeselection = false)
        {
            rtb.CaretPosition = rtb.Document.ContentStart;//move the caret to the document start
            TextPointer start = null, end = null;

            for (var i = 0; i < index + length; i++)//move the caret forward from the document start
            {
                var pos = rtb.CaretPosition.GetNextInsertionPosition(LogicalDirection.Forward);
                if (pos != null)//if the caret is able to be moved
                {
                    rtb.CaretPosition = pos;//move the caret to the larger index

                    if(index == 0 && i == index)//if the start of the selection should be at 0
                    {
                        start = rtb.Document.ContentStart;
                        if (length == 1) end = pos;//a one-position selection also ends here
                        continue;
                    }
                    else if (i == index - 1)//else if the starting pos is not 0 and we are AT the start of the selection
                    {
                        start = pos;//set the start of the selection to i
                        continue;
                    }
                    else//else if we are in the selection
                    {
                        if (start == null) continue;
                        if (i == (index + length) - 1)//if we are at the end of the selection
                        {
                            end = pos;//set the end of the selection to i
                            break;
                        }
                    }
                    //and we continue to advance the caret until i=index+length
                }
            }
            if (makeselection)
            {
                rtb.Selection.Select(start, end);//selct out text range between selected indecies
            }
            return new TextRange(start, end);//get the text range
        }
            
        /// <summary>
        /// Symbol offset from the layout line start to the caret, minus one and floored at 0, also
        /// stored in _col: an offset of 5 gives 4, an offset of 0 gives 0.
        /// </summary>
        public static int ColumnNumber(this System.Windows.Controls.RichTextBox rtb)
        {
            TextPointer cp = rtb.CaretPosition;
            var lineStart = rtb.CaretPosition.GetLineStartPosition(0);
            int ret = Math.Max(lineStart.GetOffsetToPosition(cp) - 1, 0);
            _col = ret;
            return ret;
        }
            
        private static int _line = 0;

        /// <summary>
        /// One-based count of layout lines, stepping from the document's first line start until it
        /// reaches the caret's line start or no next line exists; also stored in _line.
        /// GetLineStartPosition works on rendered lines, so wrapped text counts more lines than its
        /// '\n' segments.
        /// </summary>
        public static int CurrentLine(this System.Windows.Controls.RichTextBox rtb)
        {
            var ls = rtb.CaretPosition.GetLineStartPosition(0);
            var ls2 = rtb.Document.ContentStart.GetLineStartPosition(0);
            var lines = 1;
            for (; ; )
            {
                if (ls.CompareTo(ls2) < 1)
                    break;
                int howmany;
                ls2 = ls2.GetLineStartPosition(1, out howmany);
                if (howmany == 0)
                    break;
                ++lines;
            }
            _line = lines;
            return lines;
        }
        
        /// <summary>
        /// Lets anonymous methods be passed to Dispatcher.Invoke.
        /// </summary>
        private delegate void EmptyDelegate();
        
        /// <summary>
        /// The answer of IsInList.
        /// </summary>
        public enum ListType
        {
            None,
            Bullet,
            Ordered
        }

        /// <summary>
        /// Prints a copy of the document, made by saving it as XAML and loading that into a new
        /// FlowDocument, so paging does not touch the editor's document. With no ticket given, the
        /// queue's user ticket is used.
        /// </summary>
        public static void Print(this System.Windows.Controls.RichTextBox richTextBox, PrintQueue pq, PrintTicket ticket = null)
        {
            TextRange documentTextRange = new TextRange(richTextBox.Document.ContentStart, richTextBox.Document.ContentEnd);
            MemoryStream stream = new MemoryStream();
            documentTextRange.Save(stream, DataFormats.Xaml);
            stream.Seek(0, SeekOrigin.Begin);
            FlowDocument flowDoc = new FlowDocument();
            TextRange range = new TextRange(flowDoc.ContentStart, flowDoc.ContentEnd);
            range.Load(stream, DataFormats.Xaml);

            XpsDocumentWriter docWriter = PrintQueue.CreateXpsDocumentWriter(pq);

            PageImageableArea ia = null;
            PrintTicket pt = ticket;

            stream.Close();
            stream.Dispose();

            try
            {
                // A failure to set the job description is ignored and printing goes on.
                pq.CurrentJobSettings.Description = "Notepad.NET";
            }
            catch(Exception)
            {

            }

            // Invoke waits for the delegate, so ia and pt are set before the check below.
            Application.Current.Dispatcher.Invoke(new EmptyDelegate(delegate ()
            {
                ia = pq.GetPrintCapabilities().PageImageableArea;

                if (pt == null)
                    pt = pq.UserPrintTicket;
                
            }));

            if (docWriter != null && ia != null)
            {
                DocumentPaginator paginator = ((IDocumentPaginatorSource)flowDoc).DocumentPaginator;
                paginator.PageSize = new Size(pt.PageMediaSize.Width.Value, pt.PageMediaSize.Height.Value);
                Thickness pagePadding = flowDoc.PagePadding;
                // Each margin is at least the page's unprintable strip, with 40 more on the left.
                // Example: media width 816, origin 48, extent 720: right margin at least 816 - (48
                // + 720) = 48.
                flowDoc.PagePadding = new Thickness(
                                    Math.Max(ia.OriginWidth, pagePadding.Left) + 40,
                                    Math.Max(ia.OriginHeight, pagePadding.Top),
                                    Math.Max(pt.PageMediaSize.Width.Value - (ia.OriginWidth + ia.ExtentWidth), pagePadding.Right),
                                    Math.Max(pt.PageMediaSize.Height.Value - (ia.OriginHeight + ia.ExtentHeight), pagePadding.Bottom));

                // An unbounded column width keeps the text in a single column across the page.
                flowDoc.ColumnWidth = double.PositiveInfinity;
                Application.Current.Dispatcher.Invoke(new EmptyDelegate(delegate ()
                {
                    docWriter.Write(paginator, pt);
                }));
            }
        }
        
        public static void ClearText(this System.Windows.Controls.RichTextBox richTextBox)
        {
            richTextBox.Document.Blocks.Clear();
        }
        
        /// <summary>
        /// Same XAML copy as Print, returned without a page size set.
        /// </summary>
        public static DocumentPaginator GetPaginator(this System.Windows.Controls.RichTextBox rtb)
        {
            TextRange documentTextRange = new TextRange(rtb.Document.ContentStart, rtb.Document.ContentEnd);
            MemoryStream stream = new MemoryStream();
            documentTextRange.Save(stream, DataFormats.Xaml);
            stream.Seek(0, SeekOrigin.Begin);
            FlowDocument flowDoc = new FlowDocument();
            TextRange range = new TextRange(flowDoc.ContentStart, flowDoc.ContentEnd);
            range.Load(stream, DataFormats.Xaml);

            stream.Close();
            stream.Dispose();

            return ((IDocumentPaginatorSource)flowDoc).DocumentPaginator;
        }

        /// <summary>
        /// Replaces all content with the text as plain runs.
        /// </summary>
        public static void SetText(this System.Windows.Controls.RichTextBox rtb, string text)
        {
            rtb.Document.Blocks.Clear();
            rtb.AppendText(text);
        }

        /// <summary>
        /// File.OpenText reads as UTF-8, detecting a byte-order mark.
        /// </summary>
        public static void LoadTextFile(this System.Windows.Controls.RichTextBox richTextBox, string filename)
        {
            richTextBox.Document.Blocks.Clear();
            using (StreamReader streamReader = File.OpenText(filename))
            {
                richTextBox.AppendText(streamReader.ReadToEnd());
                streamReader.Close();
            }
        }

        /// <summary>
        /// Content is cleared before the file is opened, so a missing file or a load error leaves
        /// the box empty and the exception propagates.
        /// </summary>
        public static void LoadRTFFile(this System.Windows.Controls.RichTextBox richTextBox, string filename)
        {
            richTextBox.Document.Blocks.Clear();
            using (FileStream fs = new FileStream(filename, FileMode.Open))
            {
                new TextRange(richTextBox.Document.ContentStart, richTextBox.Document.ContentEnd).Load(fs, DataFormats.Rtf);
                fs.Close();
            }
        }

        /// <summary>
        /// Walks logical parents from element; the nearest List wins, null if none.
        /// </summary>
        private static List FindListAncestor(DependencyObject element)
        {
            while (element != null)
            {
                List list = element as List;
                if (list != null)
                    return list;
                element = LogicalTreeHelper.GetParent(element);
            }
            return null;
        }

        /// <summary>
        /// Only Disc and Decimal markers are recognised; a list with any other marker gives false
        /// and None.
        /// </summary>
        public static bool IsInList(this System.Windows.Controls.RichTextBox rtb, out ListType type)
        {
            List ancestorList = FindListAncestor(rtb.Selection.Start.Parent);
            if (ancestorList != null)
            {
                if(ancestorList.MarkerStyle == TextMarkerStyle.Disc)
                {
                    type = ListType.Bullet;
                    return true;
                }
                else if(ancestorList.MarkerStyle == TextMarkerStyle.Decimal)
                {
                    type = ListType.Ordered;
                    return true;
                }
            }
            type = ListType.None;
            return false;
        }
    }
}
