using System;
using System.Drawing;
using System.Windows.Forms;

namespace editor
{
    public partial class Form1 : Form
    {
        public Form1()
        {
            InitializeComponent();
            rtbCode.Form = this;
            // The patterns start with '^': Analizer searches from each position onward and takes
            // what it finds as starting there.
            rtbCode.setElement("comment", @"^!.*", Color.Gray);
            rtbCode.setElement("number", @"^[0-9]+(\.[0-9]+)?", Color.DarkOrange);
            rtbCode.setElement("keyword", @"^(INPUTS|PARAMETERS|DERIVATIVES|EXTERNAL_FILES|SPECIAL_CARDS|COMMENTS)\b", Color.Blue);
            updateNumberLabel();
        }

        public void updateNumberLabel()
        {
            lblNumberLines.Text = rtbCode.Lines.Length + " lines";
        }

        private void rtbCode_TextChanged(object sender, EventArgs e)
        {
            updateNumberLabel();
        }
    }
}
