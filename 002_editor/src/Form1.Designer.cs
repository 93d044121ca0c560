namespace editor
{
    partial class Form1
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.rtbCode = new editor.RTBCodeLinesNumbers();
            this.lblNumberLines = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // rtbCode
            // 
            this.rtbCode.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rtbCode.Font = new System.Drawing.Font("Courier New", 10F);
            this.rtbCode.Location = new System.Drawing.Point(0, 0);
            this.rtbCode.Name = "rtbCode";
            this.rtbCode.Size = new System.Drawing.Size(624, 419);
            this.rtbCode.TabIndex = 0;
            this.rtbCode.Text = "";
            this.rtbCode.TextChanged += new System.EventHandler(this.rtbCode_TextChanged);
            // 
            // lblNumberLines
            // 
            this.lblNumberLines.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lblNumberLines.Location = new System.Drawing.Point(0, 419);
            this.lblNumberLines.Name = "lblNumberLines";
            this.lblNumberLines.Size = new System.Drawing.Size(624, 22);
            this.lblNumberLines.TabIndex = 1;
            this.lblNumberLines.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(624, 441);
            this.Controls.Add(this.rtbCode);
            this.Controls.Add(this.lblNumberLines);
            this.Name = "Form1";
            this.Text = "editor";
            this.ResumeLayout(false);

        }

        #endregion

        private RTBCodeLinesNumbers rtbCode;
        private System.Windows.Forms.Label lblNumberLines;
    }
}
