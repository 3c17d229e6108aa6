/*
 * Builds a WPF FlowDocument as XAML text in one shared StringBuilder that derived result views
 * fill and then read. InitFlowDocument empties the buffer and opens the root element. The Write
 * helpers then append paragraphs, text blocks, tables and images in the order they are called, and
 * ExitFlowDocument closes the root. The table writers call WriteFLine once per cell, so cell
 * content lands in the same buffer between the row tags. Subscript and Superscript return Run
 * markup as strings instead of appending it, so their output reaches the document only when passed
 * as text to a writer.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace GARSARIX.ViewModel
{
    /// <summary>
    /// Base for result views, which build their reports as FlowDocument XAML in sb. Text is
    /// appended without escaping, so callers pass text through ReplaceXAMLSigns where markup
    /// characters may occur. Strings must follow the order InitFlowDocument, blocks,
    /// ExitFlowDocument.
    /// </summary>
    public abstract class ResultViewModelBase : ViewModelBase
    {
        public abstract string HeaderText { get; }
        /// <summary>
        /// Shared output of every writer in this class. InitFlowDocument empties it, so one
        /// instance can build only one report at a time.
        /// </summary>
        protected StringBuilder sb = new StringBuilder();
        protected double einsKommaNull = 1.0001;

        protected void WriteLine()
        {
            WriteLine(string.Empty);
        }
        /// <summary>
        /// Appends the text and a CR LF with no Paragraph element around them, unlike the
        /// WriteFLine overloads.
        /// </summary>
        protected void WriteLine(string text)
        {
            sb.Append(text);
            sb.Append("\r\n");
        }
        protected void Write(string text)
        {
            sb.Append(text);
        }
        /// <summary>
        /// Still writes a complete Paragraph and Span, just with no text inside.
        /// </summary>
        protected void WriteFLine()
        {
            WriteFLine(string.Empty);
        }
        /// <summary>
        /// The three-argument overload writes Black, non-bold text with no TextAlignment or
        /// KeepTogether attribute.
        /// </summary>
        protected void WriteFLine(string text)
        {
            WriteFLine(text, "Black", false);
        }
        /// <summary>
        /// Goes through the six-argument overload. For example, align "Right" yields &lt;Paragraph
        /// TextAlignment="Right" KeepTogether="False"&gt;.
        /// </summary>
        protected void WriteFLine(string text, string align)
        {
            WriteFLine(text, "Black", false, align, "", false);
        }
        /// <summary>
        /// Applies no alignment or KeepTogether. Text is inserted raw, so any markup in it is kept
        /// as markup.
        /// </summary>
        protected void WriteFLine(string text, string color, bool bold)
        {
            sb.Append("<Paragraph>");
            sb.Append(string.Format("<Span Foreground=\"{0}\">", color));
            if (bold) sb.Append("<Bold>");
            sb.Append(text);
            if (bold) sb.Append("</Bold>");
            sb.Append("</Span>");
            sb.Append("</Paragraph>");
        }
        /// <summary>
        /// Calls with exactly three arguments bind to the three-argument overload, because C#
        /// prefers a candidate that needs no defaults, so this overload runs only when align or a
        /// later argument is passed. A null or empty align omits TextAlignment, and a null or empty
        /// fontzize omits FontSize. For example, ("x","Red",true,"Center","14") gives &lt;Paragraph
        /// TextAlignment="Center" KeepTogether="False"&gt;&lt;Span Foreground="Red"
        /// FontSize="14"&gt;&lt;Bold&gt;x&lt;/Bold&gt;&lt;/Span&gt;&lt;/Paragraph&gt;.
        /// </summary>
        protected void WriteFLine(string text, string color, bool bold, string align = "", string fontzize = "", bool keeptogether = false)
        {
            if (align != null && align != "")
                sb.Append(string.Format("<Paragraph TextAlignment=\"{0}\" KeepTogether=\"{1}\">", align, keeptogether));
            else
                sb.Append(string.Format("<Paragraph KeepTogether=\"{0}\">", keeptogether));
            if (fontzize != null && fontzize != "")
                sb.Append(string.Format("<Span Foreground=\"{0}\" FontSize=\"{1}\">", color, fontzize));
            else
                sb.Append(string.Format("<Span Foreground=\"{0}\">", color));
            if (bold) sb.Append("<Bold>");
            sb.Append(text);
            if (bold) sb.Append("</Bold>");
            sb.Append("</Span>");
            sb.Append("</Paragraph>");
        }
        /// <summary>
        /// Bold underlined header, then one line per non-null entry. The block always ends with a
        /// LineBreak, which is then cut off.
        /// </summary>
        protected void WriteFTextBlock(string header, List<string> lines, bool keeptogether = false)

        {
            sb.Append(string.Format("<Paragraph KeepTogether=\"{0}\">", keeptogether));
            sb.Append("<Underline><Bold>");
            sb.Append(header);
            sb.Append("</Bold></Underline>");
            sb.Append("<LineBreak/>");
            if (lines != null)
            {
                // For lines ["a", null, "b"], the paragraph body becomes the header, a break,
                // a<LineBreak/>b, since the null entry adds nothing and the final break is cut.
                foreach (string s in lines)
                {
                    if (s != null)
                    {
                        sb.Append(s);
                        sb.Append("<LineBreak/>");
                    }
                }
            }
            // 12 is the length of "<LineBreak/>". It removes the trailing break, or the one after
            // the header when there are no lines.
            sb.Remove(sb.Length - 12, 12);
            sb.Append("</Paragraph>");
        }
        /// <summary>
        /// coloredLines holds zero-based positions in lines. For example, [1] with color "Red"
        /// wraps the second line in &lt;Span Foreground="Red"&gt;&lt;Bold&gt;. Unlike the other
        /// overload, null entries are not skipped: they append no text but still add a LineBreak.
        /// </summary>
        protected void WriteFTextBlock(string header, List<string> lines, List<int> coloredLines, string color, bool keeptogether = false)
        {
            // xml:space="preserve" keeps runs of spaces, so columns padded with spaces stay
            // aligned.
            sb.Append(string.Format("<Paragraph xml:space=\"preserve\" KeepTogether=\"{0}\">", keeptogether));
            sb.Append("<Underline><Bold>");
            sb.Append(header);
            sb.Append("</Bold></Underline>");
            sb.Append("<LineBreak/>");
            if (lines != null)
            {
                foreach (string s in lines)
                {
                    // IndexOf finds the first equal string, so a duplicate line gets the colouring
                    // of its first occurrence. coloredLines must not be null.
                    if (coloredLines.Contains(lines.IndexOf(s)))
                        sb.Append(string.Format("<Span Foreground=\"{0}\"><Bold>", color));
                    sb.Append(s);
                    if (coloredLines.Contains(lines.IndexOf(s)))
                        sb.Append("</Bold></Span>");
                    sb.Append("<LineBreak/>");
                }
            }
            // Same 12-character cut as the plain overload, removing the last LineBreak.
            sb.Remove(sb.Length - 12, 12);
            sb.Append("</Paragraph>");
        }
        /// <summary>
        /// The title row spans all nCols. Data cells after the first are right-aligned. The nCount
        /// check stops a row after nCols + 1 cells.
        /// </summary>
        protected void WriteTableBlock(int nCols, string title, List<string> headers, List<List<string>> lines, string titleBG, string headerBG, string titlecolor, string headercolor, bool showBorder)
        {
            if (showBorder)
                sb.Append("<Table CellSpacing=\"0\" BorderBrush=\"Black\" BorderThickness=\"0.3\">");
            else
                sb.Append("<Table>");
            sb.Append("<Table.Columns>");
            for (int i = 0; i < nCols; i++)
                sb.Append("<TableColumn />");
            sb.Append("</Table.Columns>");
            sb.Append("<TableRowGroup>");
            // title must not be null, because its Length is read directly. An empty title leaves
            // out the title row.
            if (title.Length > 0)
            {
                if (titleBG != null && titleBG.Length > 0)
                    sb.Append(string.Format("<TableRow Background=\"{0}\">", titleBG));
                else
                    sb.Append("<TableRow>");
                sb.Append(string.Format("<TableCell ColumnSpan=\"{0}\">", nCols.ToString()));
                // Three arguments bind to the three-argument WriteFLine, so the title paragraph is
                // bold in titlecolor and has no alignment.
                WriteFLine(title, titlecolor, true);
                sb.Append("</TableCell>");
                sb.Append("</TableRow>");
            }
            if (headers != null)
            {
                int nCount = 1;
                if (headerBG != null && headerBG.Length > 0)
                    sb.Append(string.Format("<TableRow Background=\"{0}\">", headerBG));
                else
                    sb.Append("<TableRow>");
                foreach (string s in headers)
                {
                    if (showBorder)
                        sb.Append("<TableCell BorderBrush=\"Black\" BorderThickness=\"0.3\">");
                    else
                        sb.Append("<TableCell>");
                    WriteFLine(s, headercolor, true);
                    sb.Append("</TableCell>");
                    if (nCount++ > nCols) break;
                }
                sb.Append("</TableRow>");
            }
            if (lines != null)
            {
                foreach (List<string> row in lines)
                {
                    if (row != null)
                    {
                        sb.Append("<TableRow>");
                        int nCount = 1;
                        // A row with fewer cells than nCols stays short, because no empty cells
                        // are added to fill it.
                        foreach (string s in row)
                        {
                            if (showBorder)
                                sb.Append("<TableCell BorderBrush=\"Black\" BorderThickness=\"0.3\">");
                            else
                                sb.Append("<TableCell>");
                            if (nCount > 1)
                                WriteFLine(s, "Right");
                            else
                                WriteFLine(s);
                            sb.Append("</TableCell>");
                            // nCount is compared before it is incremented. With nCols 3 the checks
                            // see 1, 2, 3 and 4, and the loop breaks after the fourth cell.
                            if (nCount++ > nCols) break;
                        }
                        sb.Append("</TableRow>");
                    }
                }
            }
            sb.Append("</TableRowGroup>");
            sb.Append("</Table>");
        }

        /// <summary>
        /// With keeptogether the table is wrapped in a Figure inside a KeepTogether paragraph, so
        /// it is not split across pages. A colWidth entry of 0, or a missing one, leaves the column
        /// auto-sized.
        /// </summary>
        protected void WriteTableBlock(int nCols, string title, List<string> headers, List<List<string>> lines, string titleBG, string headerBG, string titlecolor, string headercolor, bool showBorder, List<int> colWidth = null, List<int> colspan = null, string headerAlign = "Left", string textAlign = "Right", string firstAlign = "Left", List<string> groupheaders = null, List<int> groupheaderspan = null, bool keeptogether = false)
        {
            if (keeptogether)
            {
                sb.Append("<Paragraph KeepTogether=\"True\">");
                sb.Append("<Figure Margin=\"0,5\" Padding=\"0,0\" CanDelayPlacement=\"False\" HorizontalAnchor=\"ColumnLeft\" HorizontalOffset=\"0\">");
            }
            if (showBorder)
                sb.Append("<Table CellSpacing=\"0\" BorderBrush=\"Black\" BorderThickness=\"0.3\">");
            else
                sb.Append("<Table>");
            sb.Append("<Table.Columns>");
            for (int i = 0; i < nCols; i++)
            {
                // With colWidth [120, 0] and nCols 3, the columns come out as Width="120", auto
                // and auto.
                if (colWidth != null && i < colWidth.Count && colWidth[i] != 0)
                    sb.Append(string.Format("<TableColumn Width=\"{0}\"/>", colWidth[i]));
                else
                    sb.Append("<TableColumn />");
            }
            sb.Append("</Table.Columns>");
            sb.Append("<TableRowGroup>");
            // As in the other overload, title must be non-null, and an empty title skips the title
            // row.
            if (title.Length > 0)
            {
                if (titleBG != null && titleBG.Length > 0)
                    sb.Append(string.Format("<TableRow Background=\"{0}\">", titleBG));
                else
                    sb.Append("<TableRow>");
                sb.Append(string.Format("<TableCell ColumnSpan=\"{0}\">", nCols.ToString()));
                // Five arguments select the six-argument WriteFLine, so the title takes
                // headerAlign and gets KeepTogether="False".
                WriteFLine(title, titlecolor, true, headerAlign, "");
                sb.Append("</TableCell>");
                sb.Append("</TableRow>");
            }
            // The group header row comes above the column header row and uses the same headerBG
            // and headercolor. For example, groupheaders ["A","B"] with groupheaderspan [2,3]
            // gives two cells spanning two and three columns, while a span of 0 or 1 writes no
            // ColumnSpan.
            if (groupheaders != null)
            {
                int nCount = 1;
                if (headerBG != null && headerBG.Length > 0)
                    sb.Append(string.Format("<TableRow Background=\"{0}\">", headerBG));
                else
                    sb.Append("<TableRow>");
                foreach (string s in groupheaders)
                {
                    sb.Append("<TableCell");
                    if (showBorder)
                        sb.Append(" BorderBrush=\"Black\" BorderThickness=\"0.3\"");
                    // groupheaderspan is indexed per group header and must have at least as many
                    // entries as groupheaders.
                    if (groupheaderspan != null && groupheaderspan[nCount - 1] > 1)
                        sb.Append(string.Format(" ColumnSpan=\"{0}\"", groupheaderspan[nCount - 1].ToString()));
                    sb.Append(">");
                    WriteFLine(s, headercolor, true, headerAlign, "");
                    sb.Append("</TableCell>");
                    // The limit counts cells, not the columns they span.
                    if (nCount++ > nCols) break;
                }
                sb.Append("</TableRow>");
            }
            if (headers != null)
            {
                int nCount = 1;
                if (headerBG != null && headerBG.Length > 0)
                    sb.Append(string.Format("<TableRow Background=\"{0}\">", headerBG));
                else
                    sb.Append("<TableRow>");
                foreach (string s in headers)
                {
                    if (showBorder)
                        sb.Append("<TableCell BorderBrush=\"Black\" BorderThickness=\"0.3\">");
                    else
                        sb.Append("<TableCell>");
                    WriteFLine(s, headercolor, true, headerAlign, "");
                    sb.Append("</TableCell>");
                    if (nCount++ > nCols) break;
                }
                sb.Append("</TableRow>");
            }
            if (lines != null)
            {
                int nrow = 0;
                foreach (List<string> row in lines)
                {
                    if (row != null)
                    {
                        sb.Append("<TableRow>");
                        int nCount = 1;
                        foreach (string s in row)
                        {
                            // Padding "0,2,0,2" gives each data cell 2 units above and below and
                            // none at the sides.
                            sb.Append("<TableCell Padding=\"0,2,0,2\"");
                            if (showBorder)
                                sb.Append(" BorderBrush=\"Black\" BorderThickness=\"0.3\"");
                            // colspan is indexed by row, counting null rows too, and applies to
                            // every cell of that row. It must be as long as lines.
                            if (colspan != null && colspan[nrow] > 1)
                                sb.Append(string.Format(" ColumnSpan=\"{0}\"", colspan[nrow].ToString()));
                            sb.Append(">");
                            // textAlign and firstAlign reach the two-argument WriteFLine, where an
                            // empty string leaves out TextAlignment.
                            if (nCount > 1)
                                WriteFLine(s, textAlign);
                            else
                                WriteFLine(s, firstAlign);
                            sb.Append("</TableCell>");
                            if (nCount++ > nCols) break;
                        }
                        sb.Append("</TableRow>");
                    }
                    nrow++;
                }
            }
            sb.Append("</TableRowGroup>");
            sb.Append("</Table>");
            // The Figure and Paragraph are closed only when they were opened at the start, which
            // keeps the markup balanced.
            if (keeptogether)
            {
                sb.Append("</Figure>");
                sb.Append("</Paragraph>");
            }
        }

        /// <summary>
        /// sImgName, width and height go into the Image attributes without escaping, so a double
        /// quote in sImgName would end the Source attribute early.
        /// </summary>
        protected void WriteImage(string sImgName, int width, int height)
        {
            sb.Append("<BlockUIContainer>");
            sb.Append(string.Format("<Image Source=\"{0}\" Width=\"{1}\" Height=\"{2}\" HorizontalAlignment=\"Center\" Margin=\"10\"/>", sImgName, width, height));
            sb.Append("</BlockUIContainer>");
        }

        /// <summary>
        /// Produces inline content, so it belongs inside a paragraph's content rather than among
        /// the block elements that the other writers append.
        /// </summary>
        protected void WriteInlineImage(string sImgName, int width, int height)
        {
            sb.Append("<InlineUIContainer>");
            sb.Append(string.Format("<Image Source=\"{0}\" Width=\"{1}\" Height=\"{2}\" HorizontalAlignment=\"Center\" Margin=\"10\"/>", sImgName, width, height));
            sb.Append("</InlineUIContainer>");
        }
        /// <summary>
        /// Clears the buffer and opens the root with the XAML presentation namespace, which
        /// XamlReader.Load needs in order to resolve the element names. The defaults are Palatino
        /// Linotype, size 12 and Auto column width.
        /// </summary>
        protected void InitFlowDocument(string fontfamily = "", string fontsize = "", string colWidth = "")
        {
            // Setting Length to 0 discards anything already in sb, so calling this partway through
            // a report loses what was written.
            sb.Length = 0;
            if (fontfamily == null || fontfamily == "")
                fontfamily = "Palatino Linotype";
            if (fontsize == null || fontsize == "")
                fontsize = "12";
            if (colWidth == null || colWidth == "")
                colWidth = "Auto";
            sb.Append(string.Format("<FlowDocument PagePadding=\"10\" xmlns=\"http://schemas.microsoft.com/winfx/2006/xaml/presentation\"  FontFamily=\"{0}\" FontSize=\"{1}\" ColumnWidth=\"{2}\">",fontfamily,fontsize,colWidth));
        }
        protected void ExitFlowDocument()
        {
            sb.Append("</FlowDocument>");
        }
        protected string ReplaceXAMLSigns(string line)
        {
            // The & replacement runs first, so any & contained in the codes inserted by the later
            // replacements is not replaced again. line must not be null.
            line = line.Replace("&", SymbolCodes.And);
            line = line.Replace("<", SymbolCodes.LessThan);
            line = line.Replace(">", SymbolCodes.GreaterThan);
            line = line.Replace("\"", SymbolCodes.Quote);
            return line;
        }
        /// <summary>
        /// If text[0] is a digit set subscript
        /// </summary>
        protected string Subscript(string text, string fontsize = "", bool UseBaseline = false)
        {
            // A null or empty fontsize falls back to 8. Only the lowered-run branch uses it; the
            // Typography.Variants run keeps the surrounding font size.
            if (fontsize == null || fontsize == "")
                fontsize = "8";
            // Digits, or UseBaseline, get a smaller lowered run, because Typography.Variants only
            // takes effect where the font has subscript glyphs. text must not be empty.
            if (Char.IsDigit(text[0]) | UseBaseline)
            {
                // For example, Subscript("2") returns a size-8 Run with
                // BaselineAlignment="Subscript", while Subscript("max") takes the
                // Typography.Variants branch. text is inserted unescaped.
                return string.Format("<Run FontFamily=\"Palatino Linotype\" BaselineAlignment=\"Subscript\" FontSize=\"{1}\">{0}</Run>", text,fontsize);
            }
            else
            {
                return string.Format("<Run FontFamily=\"Palatino Linotype\" Typography.Variants=\"Subscript\">{0}</Run>", text);
            }
        }
        /// <summary>
        /// Mirrors Subscript with raised text. Superscript("2") gives a size-8 Run with
        /// BaselineAlignment="Superscript", and Superscript("n") uses Typography.Variants instead.
        /// </summary>
        protected string Superscript(string text, string fontsize = "", bool UseBaseline = false)
        {
            if (fontsize == null || fontsize == "")
                fontsize = "8";
            // The | operator evaluates both sides, so text[0] is read even when UseBaseline is
            // true, and an empty text throws in either case.
            if (Char.IsDigit(text[0]) | UseBaseline)
            {
                return string.Format("<Run FontFamily=\"Palatino Linotype\" BaselineAlignment=\"Superscript\" FontSize=\"{1}\">{0}</Run>", text, fontsize);
            }
            else
            {
                return string.Format("<Run FontFamily=\"Palatino Linotype\" Typography.Variants=\"Superscript\">{0}</Run>", text);
            }
        }
    }
}
