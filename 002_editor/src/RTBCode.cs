/*
 * A RichTextBox that colours code one line at a time, and a subclass that draws line numbers in a
 * left gutter. After each text change, RTBCode feeds the caret's line to an Analizer and gives
 * each token's span the colour registered for its name through setElement, dropping WM_PAINT while
 * the selection moves. Paste and Ctrl+Z are intercepted: a paste inserts plain clipboard text,
 * recolours the lines it touched and then raises TextChanged once. RTBCodeLinesNumbers paints the
 * gutter after each WM_PAINT and widens the left margin when the line count changes.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Windows.Forms.VisualStyles;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;

namespace editor
{
    public class RTBCode : RichTextBox
    {
        [DllImport("user32.dll")]
        public static extern IntPtr SendMessage(IntPtr hWnd, uint Msg, int wParam, int lParam);

        public const int WM_PAINT = 0xF;
        public const int WM_NCCALCSIZE = 0x83;
        public const int WM_DESTROY = 0x2;
        public const int WM_ERASEBKGND = 0x14;
        public const int WM_NCPAINT = 0x85;
        public const int WM_PRINTCLIENT = 0x318;
        public const int WM_USER = 0x400;
        public const int WM_PASTE = 0x302;
        public const int EC_LEFTMARGIN = 0x1;
        public const int EC_RIGHTMARGIN = 0x2;
        public const int EM_GETSEL = 0xB0;
        public const int EM_SETMARGINS = 0xD3;
        public const int EM_GETMARGINS = 0xD4;
        public const int EM_GETFIRSTVISIBLELINE = 0xCE;
        public const int EM_GETLINECOUNT = 0xBA;
        public const int EM_LINEFROMCHAR = 0xC9;
        public const int EM_GETSCROLLPOS = (WM_USER + 221);
        public const int EM_LINEINDEX = 0xBB;
        public const int EM_POSFROMCHAR = 0xD6;
        public const int EM_CHARFROMPOS = 0xD7;

        /// <summary>
        /// Set by paint and cleared before each recolour in OnTextChanged and RefreshBetween2Lines;
        /// while it is set, paint returns at once, so a call made during colouring does nothing.
        /// </summary>
        private bool _isPaint;
        private bool _suspendPaint;
        private int _lastPosition;
        private bool _inUndo;

        /// <summary>
        /// Must be assigned before any paste, since OnPaste calls updateNumberLabel on it.
        /// </summary>
        public Form1 Form;

        /// <summary>
        /// False only inside OnPaste, so the TextChanged events of the insert itself are ignored
        /// here and in RTBCodeLinesNumbers.
        /// </summary>
        protected bool notPasting = true;
        private Analizer analyse = new Analizer();
        /// <summary>
        /// Maps an element name to its colour. It holds the analyser's pattern names plus
        /// "_default", so as long as patterns are only added through setElement, every token type
        /// that paint looks up has an entry.
        /// </summary>
        private Dictionary<String, Color> _elementColor = new Dictionary<string, Color>();

        public RTBCode()
        {
            _isPaint = false;
            _lastPosition = 0;
            _suspendPaint = false;
            _elementColor.Add("_default", Color.Black);
            this.WordWrap = false;
            analyse.returnFirst = false;
        }

        /// <summary>
        /// Registers a pattern and its colour under one name; reusing a name replaces both.
        /// </summary>
        public void setElement(string nom, string pattern, Color color)
        {
            _elementColor[nom] = color;
            analyse._elementLanguage[nom] = pattern;
        }

        /// <summary>
        /// Colours only the line holding the caret. Token positions are relative to that line, so
        /// the line's first character index is added to each. Example: a line starting at index 40
        /// with a token at 2 of length 3 colours indices 42 to 44. The caret is then restored and
        /// the selection colour reset to black, so the next typed text starts black.
        /// </summary>
        private void paint()
        {
            if (!_isPaint)
            {
                // On empty text Lines has no entry to read, so nothing is done.
                if (Text.Length > 0)
                {

                    SuspendPaint();
                    _isPaint = true;

                    int posInit = SelectionStart;

                    int first = GetFirstCharIndexOfCurrentLine();
                    int nline = GetLineFromCharIndex(first);
                    if (nline >= Lines.Length)
                        nline = Lines.Length - 1;
                    String ligne = Lines[nline];

                    analyse.Analize(ref ligne, 0, ligne.Length);

                    Token token;
                    while ((token = analyse.NextToken()) != null)
                    {
                        SelectionStart = token.position + first;
                        SelectionLength = token.longueur;
                        SelectionColor = _elementColor[token.type];
                    }
                    DeselectAll();
                    SelectionStart = posInit;
                    SelectionColor = Color.Black;
                    ResumePaint();
                }
            }

        }

        protected override void OnTextChanged(EventArgs e)
        {
            // During a paste this skips base.OnTextChanged as well; OnPaste raises it once after the
            // insert. An undo notifies the subscribers but is not recoloured.
            if (notPasting)
            {
                _isPaint = false;
                base.OnTextChanged(e);
                if (_inUndo)
                {
                    _inUndo = false;
                    return;
                }

                paint();
            }
        }

        protected override void OnSelectionChanged(EventArgs e)
        {
            base.OnSelectionChanged(e);
            _lastPosition = SelectionStart;
        }


        protected override void WndProc(ref Message m)
        {
            // While colouring, the control's own painting is skipped; ResumePaint invalidates
            // afterwards, so one full repaint follows.
            if (m.Msg == WM_PAINT && _suspendPaint)
                return;
            // A WM_PASTE message is handled by OnPaste instead of the base control, so it too goes
            // through InsertText with the clipboard's plain text.
            if (m.Msg == WM_PASTE)
            {
                OnPaste();
                return;
            }

            base.WndProc(ref m);
        }


        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            switch (keyData)
            {
                // Both paste shortcuts go to OnPaste; returning true keeps the base control from
                // pasting as well.
                case Keys.Shift | Keys.Insert:
                case Keys.Control | Keys.V:
                    OnPaste();
                    return true;
                // Undo is raised here so the flag is already set when its TextChanged arrives. With
                // nothing to undo no TextChanged arrives, so the flag is not set.
                case Keys.Control | Keys.Z:
                    _inUndo = CanUndo;
                    Undo();
                    return true;
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }

        /// <summary>
        /// Recolours lines l1 to l2 inclusive; only l1 is clamped at 0.
        /// </summary>
        public void Refresh(int l1, int l2)
        {
            RefreshBetween2Lines(Math.Max(l1, 0), l2);
        }
        /// <summary>
        /// Any call to Refresh now recolours every line as well as redrawing.
        /// </summary>
        public override void Refresh()
        {
            RefreshBetween2Lines(0, Lines.Length - 1);
        }

        protected void RefreshBetween2Lines(int l1, int l2)
        {
            // base.Refresh is the plain Control redraw, not this class's override, so there is no
            // recursion.
            base.Refresh();
            int init = SelectionStart;
            Cursor.Current = Cursors.WaitCursor;

            for (int line = l1; line <= l2; line++)
            {
                SelectionStart = this.GetFirstCharIndexFromLine(line);
                _isPaint = false;
                paint();
                SelectionStart = init;
            }
            Cursor.Current = Cursors.IBeam;
        }

        public void SuspendPaint()
        {
            _suspendPaint = true;
        }

        public void ResumePaint()
        {
            _suspendPaint = false;
            Invalidate();
        }


        /// <summary>
        /// Order matters. notPasting is cleared before the insert so its TextChanged events are
        /// ignored. The touched lines are then recoloured, from the original caret line to the line
        /// where the caret ends. Only after notPasting is set again is TextChanged raised once,
        /// reaching subscribers and the gutter width update.
        /// </summary>
        public void OnPaste()
        {
            notPasting = false;
            int origLine = GetLineFromCharIndex(SelectionStart);
            int origLineIndex = GetFirstCharIndexFromLine(origLine);

            // Only the plain text of the clipboard is inserted, so formatting from the source is
            // dropped.
            string textToInsert = Clipboard.GetText();
            InsertText(textToInsert);

            int currLine = GetLineFromCharIndex(SelectionStart);
            Refresh(origLine, currLine);
            notPasting = true;
            OnTextChanged(EventArgs.Empty);
            Form.updateNumberLabel();
        }

        protected virtual void InsertText(string textToInsert)
        {
            // The text after the selection is not changed by the insert, so the caret is put back
            // as far from the end as it was, whatever line breaks the control stores for "\r\n".
            int charsAfter = TextLength - SelectionStart - SelectionLength;
            this.Select(this.SelectionStart, this.SelectionLength);
            this.SelectedText = textToInsert;

            // Example: with 10 characters, the caret at 4 and nothing selected, charsAfter is 6;
            // after inserting 3 characters TextLength is 13 and the caret goes to 7, just after
            // the insert.
            this.SelectionStart = TextLength - charsAfter;
        }
    }


    /// <summary>
    /// Adds a line-number gutter whose width follows the number of digits in the line count; the
    /// text is pushed right by the edit control's left margin.
    /// </summary>
    public class RTBCodeLinesNumbers : RTBCode
    {
        Font gutterFont = new Font("Courier New", 10, FontStyle.Bold);
        Color gutterBackgroundColor = Color.White;
        Color gutterForegroundColor = Color.Green;

        Color dottedLineColor = Color.Green;
        DashStyle dottedLineStyle = DashStyle.Dot;

        /// <summary>
        /// Stays zero until a text change makes the line count differ from oldNbreLigne, so no
        /// gutter width is reserved before then.
        /// </summary>
        private int gutterWidth;
        private int firstVisibleLine;
        private Rectangle gutterRect;
        private Rectangle textRect;
        private Pen dottedLine;
        /// <summary>
        /// Line count at the last width measurement; the width is measured again only when the
        /// count differs.
        /// </summary>
        private int oldNbreLigne;

        private SolidBrush gutterBrush;
        private SolidBrush backBrush;
        private SolidBrush gutterTextBrush;
        private StringFormat sf;

        public RTBCodeLinesNumbers()
        {
            this.SetStyle(ControlStyles.Opaque
                          | ControlStyles.AllPaintingInWmPaint
                          | ControlStyles.CacheText
                          | ControlStyles.DoubleBuffer,
                          true);

            dottedLine = new Pen(dottedLineColor, 1);
            dottedLine.DashStyle = dottedLineStyle;

            gutterBrush = new SolidBrush(gutterBackgroundColor);
            backBrush = new SolidBrush(BackColor);
            gutterTextBrush = new SolidBrush(gutterForegroundColor);
            sf = StringFormat.GenericDefault;
            sf.Trimming = StringTrimming.None;
            sf.Alignment = StringAlignment.Far;
        }


        /// <summary>
        /// The base control paints the text first and the gutter is drawn over it; this also runs
        /// when RTBCode dropped the message because painting was suspended.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            switch (m.Msg)
            {
                case WM_PAINT:
                    {
                        base.WndProc(ref m);
                        paint();
                    } break;

                default:
                    base.WndProc(ref m);
                    break;
            }
        }

        /// <summary>
        /// Draws the gutter over the text: its background, the number of each visible line, then
        /// the dotted line at its edge.
        /// </summary>
        private void paint()
        {
            // This is a separate private method from RTBCode.paint, and calls inside this class
            // reach this one.
            Graphics g = CreateGraphics();
            g.FillRectangle(gutterBrush, gutterRect);
            // Lines are found through character indexes, as RTBCode does: under Mono the EM_
            // messages are not answered.
            firstVisibleLine = GetLineFromCharIndex(GetCharIndexFromPosition(new Point(0, 0)));
            for (int line = firstVisibleLine; line < Lines.Length; line++)
            {
                int top = GetPositionFromCharIndex(GetFirstCharIndexFromLine(line)).Y;
                // Lines whose top lies below the control's height end the loop, so only numbers
                // that can be seen are drawn.
                if (top > Height)
                    break;
                g.DrawString((line + 1) + ":", gutterFont, gutterTextBrush, new RectangleF(0, top, gutterWidth, gutterFont.Height), sf);
            }
            g.DrawLine(dottedLine, gutterWidth, 0, gutterWidth, Height);
            g.Dispose();
        }


        protected override void OnResize(EventArgs e)
        {
            gutterRect = new Rectangle(new Point(0, 0), new Size(gutterWidth, Height));
            base.OnResize(e);
        }


        protected override void OnTextChanged(EventArgs e)
        {
            if (notPasting)
            {
                base.OnTextChanged(e);
                // Example: 7 lines measure "10:", since at least two digits are reserved, and 150
                // lines measure "150:"; 6 pixels are added to the measured width.
                if (oldNbreLigne != this.Lines.Length)
                {
                    oldNbreLigne = this.Lines.Length;
                    Graphics g = CreateGraphics();
                    GutterWidth = g.MeasureString(Math.Max(10, Lines.Length).ToString() + ":", gutterFont).ToSize().Width + 6;
                    g.Dispose();
                }
            }
        }
        #region Propriétés

        [Description("Obtient ou défini la police de caractères du gutter")]
        [Category("Gutter")]
        public Font GutterFont
        {
            get
            {
                return gutterFont;
            }
            // Redraws the gutter at once, but the width stays as measured until the line count
            // changes.
            set
            {
                gutterFont = value;
                paint();
            }
        }

        [Category("Gutter")]
        [Description("Obtient ou défini la couleur d'arrière plan du gutter")]
        [DefaultValue(typeof(Color), "White")]
        public Color GutterBackgroundColor
        {
            get
            {
                return gutterBackgroundColor;
            }
            set
            {
                gutterBackgroundColor = value;
                // The old brush is disposed before it is replaced; Invalidate then brings a
                // WM_PAINT, which redraws the gutter.
                gutterBrush.Dispose();
                gutterBrush = new SolidBrush(value);
                Invalidate();
            }
        }

        [DefaultValue(typeof(Color), "Green")]
        [Description("Obtient ou défini la couleur d'avant plan du gutter")]
        [Category("Gutter")]
        public Color GutterForegroundColor
        {
            get
            {
                return gutterForegroundColor;
            }
            set
            {
                gutterForegroundColor = value;
                gutterTextBrush.Dispose();
                gutterTextBrush = new SolidBrush(value);
                Invalidate();
            }
        }

        [DefaultValue(typeof(Color), "Green")]
        [Category("Gutter")]
        [Description("Obtient ou défini la couleur de la ligne de séparation")]
        public Color DottedLineColor
        {
            get
            {
                return dottedLineColor;
            }
            // The pen is changed in place and the gutter is redrawn directly, without invalidating
            // the text.
            set
            {
                dottedLineColor = value;
                dottedLine.Color = value;
                paint();
            }
        }

        [Description("Obtient ou défini le style de la ligne de séparation")]
        [Category("Gutter")]
        [DefaultValue(typeof(DashStyle), "Dot")]
        public DashStyle DottedLineStyle
        {
            get
            {
                return dottedLineStyle;
            }
            set
            {
                dottedLineStyle = value;
                dottedLine.DashStyle = value;
                paint();
            }
        }

        int GutterWidth
        {
            set
            {
                // Only a real change resets the margin. EM_SETMARGINS with EC_LEFTMARGIN starts
                // the text 6 pixels right of the gutter, and the rectangles are rebuilt for the
                // new width.
                if (value != gutterWidth)
                {
                    gutterWidth = value;
                    SendMessage(Handle, EM_SETMARGINS, EC_LEFTMARGIN, gutterWidth + 6);
                    gutterRect = new Rectangle(new Point(0, 0), new Size(gutterWidth, Height));
                    textRect = new Rectangle(new Point(gutterWidth, 0), new Size(Width - gutterWidth, Height));
                    Invalidate();
                }
            }
        }


        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                gutterBrush.Dispose();
                backBrush.Dispose();
                gutterTextBrush.Dispose();
                sf.Dispose();
            }
            base.Dispose(disposing);
        }
    }

}
