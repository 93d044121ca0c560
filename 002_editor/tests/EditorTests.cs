/*
 * Drives a shown Form1 through its editor control as a user would: text is typed into the
 * selection, pasted from the clipboard or taken back with Ctrl+Z. The colour each token gets is
 * read back by selecting it, the line-count label is checked after edits, and the gutter is
 * checked by copying the screen.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace editor.Tests
{
    public class EditorTests : IDisposable
    {
        private readonly Form1 form = new Form1();
        private readonly RTBCodeLinesNumbers editor;

        public EditorTests()
        {
            editor = form.Controls.OfType<RTBCodeLinesNumbers>().Single();
            // Showing the form and pumping messages creates the window handles before any test
            // edits the text.
            form.Show();
            Application.DoEvents();
        }

        public void Dispose()
        {
            form.Dispose();
        }

        private Color ColorAt(int start, int length)
        {
            editor.Select(start, length);
            return editor.SelectionColor;
        }

        private void Type(string text)
        {
            editor.SelectedText = text;
        }

        [Fact]
        public void TypingColoursTheTokensOfTheCaretLine()
        {
            Type("INPUTS 12 x ! note");
            // Colours are compared as ARGB values because Color equality also compares names, so
            // Color.Blue would not equal the same colour read back from the control.
            Assert.Equal(Color.Blue.ToArgb(), ColorAt(0, 6).ToArgb());
            Assert.Equal(Color.DarkOrange.ToArgb(), ColorAt(7, 2).ToArgb());
            Assert.Equal(Color.Black.ToArgb(), ColorAt(10, 1).ToArgb());
            Assert.Equal(Color.Gray.ToArgb(), ColorAt(12, 6).ToArgb());
        }

        [Fact]
        public void ALongLineAndTheNextAreEachColouredAsTheirOwn()
        {
            // "long line " is 10 characters, so this is a 300-character line with no line break.
            string longLine = String.Concat(Enumerable.Repeat("long line ", 30));
            Type(longLine + "77");
            Assert.Equal(Color.DarkOrange.ToArgb(), ColorAt(longLine.Length, 2).ToArgb());
            Type("\nINPUTS");
            Assert.Equal(Color.Blue.ToArgb(), ColorAt(longLine.Length + 3, 6).ToArgb());
        }

        [Fact]
        public void PasteInsertsColoursEveryLineAndCountsTheLines()
        {
            Clipboard.SetText("PARAMETERS 1\nCOMMENTS 2\n");
            editor.OnPaste();
            Assert.Equal("PARAMETERS 1\nCOMMENTS 2\n", editor.Text);
            // "COMMENTS" starts at 13, after the 12-character "PARAMETERS 1" and its line break,
            // and the "2" after it is at 22.
            Assert.Equal(Color.Blue.ToArgb(), ColorAt(0, 10).ToArgb());
            Assert.Equal(Color.Blue.ToArgb(), ColorAt(13, 8).ToArgb());
            Assert.Equal(Color.DarkOrange.ToArgb(), ColorAt(22, 1).ToArgb());
            // The trailing line break leaves an empty third line, which Lines counts.
            Assert.Equal("3 lines", form.Controls.OfType<Label>().Single().Text);
        }

        [Fact]
        public void CtrlZTakesBackWhatWasTypedLast()
        {
            editor.Text = "INPUTS";
            editor.SelectionStart = 6;
            Type("\n12");
            Message msg = new Message();
            object[] args = { msg, Keys.Control | Keys.Z };
            // ProcessCmdKey is protected, so it is reached through reflection; true means the key
            // was handled.
            bool taken = (bool)typeof(RTBCode).GetMethod("ProcessCmdKey", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(editor, args);
            Assert.True(taken);
            // A single Ctrl+Z removes both the line break and "12", and the label follows back to
            // one line.
            Assert.Equal("INPUTS", editor.Text);
            Assert.Equal("1 lines", form.Controls.OfType<Label>().Single().Text);
        }

        [Fact]
        public void RefreshColoursTheWholeTextAgain()
        {
            editor.Text = "foo 1\nbar foo";
            // The pattern is set after the text, so only Refresh can colour the "foo"s already
            // there.
            editor.setElement("word", "^foo", Color.Red);
            editor.Refresh();
            Assert.Equal(Color.Red.ToArgb(), ColorAt(0, 3).ToArgb());
            Assert.Equal(Color.Red.ToArgb(), ColorAt(10, 3).ToArgb());
            Assert.Equal(Color.Black.ToArgb(), ColorAt(6, 1).ToArgb());
        }

        [Fact]
        public void TheGutterShowsTheLineNumbers()
        {
            // Twelve lines make the numbers 10 to 12 two digits wide.
            for (int line = 1; line <= 12; line++)
                Type("INPUTS " + line + "\n");
            editor.Invalidate();
            Application.DoEvents();
            // The left end of "10:" to "12:"; the dotted line at the gutter's edge lies further right.
            Rectangle gutter = editor.RectangleToScreen(new Rectangle(0, 0, 12, editor.ClientSize.Height));
            using (Bitmap shot = new Bitmap(gutter.Width, gutter.Height))
            {
                using (Graphics g = Graphics.FromImage(shot))
                    g.CopyFromScreen(gutter.Location, Point.Empty, gutter.Size);
                bool found = false;
                for (int x = 0; x < shot.Width; x++)
                    for (int y = 0; y < shot.Height; y++)
                        found |= shot.GetPixel(x, y).ToArgb() == editor.GutterForegroundColor.ToArgb();
                Assert.True(found);
            }
        }
    }
}
