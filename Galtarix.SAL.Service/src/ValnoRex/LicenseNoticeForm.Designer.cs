using System;
using System.Windows.Forms;

namespace ValnoRex
{
  public class LicenseNoticeForm: Form
  {
    
    private System.ComponentModel.IContainer components;
    private Button okCancelButton;
    private Label serviceDescrip;
    
    
    public LicenseNoticeForm () {
      this.InitializeComponent();    
    }

    void okCancelButtonClick(object sender, EventArgs e)
    {
      this.Close();
    }

    protected override void Dispose(bool disposing) {
      if (disposing) {
        if (this.components != null) {
          this.components.Dispose();
        }
      }
      base.Dispose(disposing);
    }
    
    void InitializeComponent() {
      this.okCancelButton = new System.Windows.Forms.Button();
      this.serviceDescrip = new System.Windows.Forms.Label();
      this.SuspendLayout();
      // okCancelButton
      this.okCancelButton.Location = new System.Drawing.Point(111, 67);
      this.okCancelButton.Name = StringDecoder.Decode("ᓋᓞᓝᓝᓘᓗᒚ");
      this.okCancelButton.Size = new System.Drawing.Size(61, 29);
      this.okCancelButton.TabIndex = 0;
      this.okCancelButton.Text = StringDecoder.Decode("ᒼᓝᓘᓙ");
      this.okCancelButton.UseVisualStyleBackColor = true;
      this.okCancelButton.Click += new EventHandler(okCancelButtonClick);
      // serviceDescrip
      this.serviceDescrip.AutoSize = true;
      this.serviceDescrip.Location = new System.Drawing.Point(50, 35);
      this.serviceDescrip.Name = StringDecoder.Decode("ᓕᓊᓋᓎᓕᒚ");
      this.serviceDescrip.Size = new System.Drawing.Size(205, 13);
      this.serviceDescrip.TabIndex = 1;
      this.serviceDescrip.Text = StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒉᒼᓎᓛᓟᓒᓌᓎᒉᓛᓞᓗᓗᓒᓗᓐᒉᓒᓗᒉᒭᒮᒫᒾᒰᒉᓖᓘᓍᓎᒗ");
      // LicenseNoticeForm
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.ClientSize = new System.Drawing.Size(295, 130);
      this.ControlBox = false;
      this.Controls.Add(this.serviceDescrip);
      this.Controls.Add(this.okCancelButton);
      this.MaximizeBox = false;
      this.Name = StringDecoder.Decode("ᒯᓘᓛᓖᒭᓎᓋᓞᓐ");
      this.Opacity = 0.9;
      this.Text = StringDecoder.Decode("ᒴᓘᓏᓊᓡᒉᒵᓒᓌᓎᓗᓜᓎᒉᒼᓎᓛᓟᓒᓌᓎ");
      this.ResumeLayout(false);
      this.PerformLayout();
    }
    
  }
}
