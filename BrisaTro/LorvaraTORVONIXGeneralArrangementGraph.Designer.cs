namespace BrisaTro
{
    partial class LorvaraTORVONIXGeneralArrangementGraph
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // LorvaraTORVONIXGeneralArrangementGraph
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "LorvaraTORVONIXGeneralArrangementGraph";
            this.Size = new System.Drawing.Size(480, 323);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
