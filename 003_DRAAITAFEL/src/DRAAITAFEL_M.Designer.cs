using System.ComponentModel;

namespace DRAAITAFEL
{
    public partial class DRAAITAFEL_M
    {
        private System.Windows.Forms.Button butTERUG;
        private System.Windows.Forms.Button butRAPPORT;

        private IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.butTERUG = new System.Windows.Forms.Button();
            this.butRAPPORT = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // butTERUG
            // 
            this.butTERUG.Location = new System.Drawing.Point(2, 3);
            this.butTERUG.Name = "butTERUG";
            this.butTERUG.Size = new System.Drawing.Size(75, 23);
            this.butTERUG.TabIndex = 0;
            this.butTERUG.Text = "Terug";
            this.butTERUG.UseVisualStyleBackColor = true;
            this.butTERUG.Click += new System.EventHandler(this.butTERUG_Click);
            // 
            // butRAPPORT
            // 
            this.butRAPPORT.Location = new System.Drawing.Point(83, 3);
            this.butRAPPORT.Name = "butRAPPORT";
            this.butRAPPORT.Size = new System.Drawing.Size(121, 23);
            this.butRAPPORT.TabIndex = 1;
            this.butRAPPORT.Text = "Naar Rapport";
            this.butRAPPORT.UseVisualStyleBackColor = true;
            this.butRAPPORT.Click += new System.EventHandler(this.butRAPPORT_Click);
            // 
            // Form
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(800, 450);
            this.Controls.Add(this.butRAPPORT);
            this.Controls.Add(this.butTERUG);
            this.Name = "M";
            this.Text = "DRAAITAFEL";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.ResumeLayout(false);
        }
    }
}
