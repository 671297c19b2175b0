/*
 * A Windows Forms demo that loads fingerprint images from BMP files, extracts templates from them
 * with UFExtractor, and can verify two such templates against each other with UFMatcher. Each
 * button handler builds a new extractor whose mode comes from the scanner-type combo box, then
 * calls ExtractTemplate, which asks for a file, loads the bitmap and extracts into a buffer the
 * caller supplies. Every step writes either OK or the SDK's error text to the message box, and any
 * failure or cancel ends the action. The only state the handlers share is m_strError, which each
 * error lookup overwrites.
 */
using Suprema;

namespace Suprema
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;

	public class UFE30_ImageDemo : System.Windows.Forms.Form
	{
		/// <summary>
		/// The handlers use this both to allocate each template buffer and as the extractor's
		/// TemplateSize setting.
		/// </summary>
		private const int MAX_TEMPLATE_SIZE = 384;
		private const int MAX_IMAGE_WIDTH = 640;
		private const int MAX_IMAGE_HEIGHT = 640;

		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.TextBox tbxMessage;
		private System.Windows.Forms.Button btnExtract;
		private System.Windows.Forms.Button btnMatch;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ComboBox cbMode;
		/// <summary>
		/// Filled by GetErrorString and read right after, so it only ever holds the latest error
		/// text.
		/// </summary>
		private string m_strError;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.tbxMessage = new System.Windows.Forms.TextBox();
			this.btnExtract = new System.Windows.Forms.Button();
			this.btnMatch = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.cbMode = new System.Windows.Forms.ComboBox();
			this.SuspendLayout();
			// 
			// tbxMessage
			// 
			this.tbxMessage.Location = new System.Drawing.Point(12, 80);
			this.tbxMessage.Multiline = true;
			this.tbxMessage.Name = "tbxMessage";
			this.tbxMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.tbxMessage.Size = new System.Drawing.Size(396, 84);
			this.tbxMessage.TabIndex = 0;
			this.tbxMessage.WordWrap = false;
			// 
			// btnExtract
			// 
			this.btnExtract.Location = new System.Drawing.Point(12, 12);
			this.btnExtract.Name = "btnExtract";
			this.btnExtract.Size = new System.Drawing.Size(180, 24);
			this.btnExtract.TabIndex = 1;
			this.btnExtract.Text = "Extract from an image";
			this.btnExtract.UseVisualStyleBackColor = true;
			this.btnExtract.Click += new System.EventHandler(this.btnExtract_Click);
			// 
			// btnMatch
			// 
			this.btnMatch.Location = new System.Drawing.Point(12, 44);
			this.btnMatch.Name = "btnMatch";
			this.btnMatch.Size = new System.Drawing.Size(180, 24);
			this.btnMatch.TabIndex = 2;
			this.btnMatch.Text = "Match using two images";
			this.btnMatch.UseVisualStyleBackColor = true;
			this.btnMatch.Click += new System.EventHandler(this.btnMatch_Click);
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(256, 16);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(131, 12);
			this.label1.TabIndex = 3;
			this.label1.Text = "Mode (Scanner Type)";
			// 
			// cbMode
			// 
			this.cbMode.FormattingEnabled = true;
			this.cbMode.Items.AddRange(new object[] {
            "SFR200",
            "SFR300",
            "SFR300v2",
            "GENERAL*"});
			this.cbMode.Location = new System.Drawing.Point(276, 36);
			this.cbMode.Name = "cbMode";
			this.cbMode.Size = new System.Drawing.Size(112, 20);
			this.cbMode.TabIndex = 4;
			// 
			// UFE30_ImageDemo
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 12F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(422, 175);
			this.Controls.Add(this.cbMode);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.btnMatch);
			this.Controls.Add(this.btnExtract);
			this.Controls.Add(this.tbxMessage);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.Name = "UFE30_ImageDemo";
			this.Text = "UniFinger Engine SDK 3.0 Image Demo (VC#)";
			this.Load += new System.EventHandler(this.UFE30_ImageDemo_Load);
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		public UFE30_ImageDemo()
		{
			InitializeComponent();
		}

		private void UFE30_ImageDemo_Load(object sender, System.EventArgs e)
		{
			// Index 3 is the "GENERAL*" entry, so general mode is preselected until the user picks
			// a scanner type.
			cbMode.SelectedIndex = 3;
		}

		/// <summary>
		/// Returns false when the dialog is cancelled, the bitmap fails to load, or extraction
		/// fails, logging a message in each case; the template bytes land in the caller's buffer,
		/// which must be large enough for the extractor's output.
		/// </summary>
		public bool ExtractTemplate(ref UFExtractor Extractor, byte[] Template, out int TemplateSize)
		{
			UFE_STATUS status;
			byte[] image = null;
			int width;
			int height;
			int quality;
			OpenFileDialog dialog = new OpenFileDialog();
			// Set first so the out parameter has a defined value, 0, on every early return.
			TemplateSize = 0;

			// Dialog for getting image file name
			dialog.Filter = "Bitmap files (*.bmp)|*.bmp";
			dialog.DefaultExt = "bmp"; 

			if (dialog.ShowDialog() != DialogResult.OK)
			{
				tbxMessage.AppendText("Image file selection is cancelled by user\r\n");
				return false;
			}

			// Load an image from BMP file
			status = UFExtractor.LoadImageFromBMPFile(dialog.FileName, out image, out width, out height);
			if (status == UFE_STATUS.UFE_OK)
			{
				tbxMessage.AppendText("UFExtractor LoadImageFromBMPFile: OK\r\n");
			}
			else
			{
				// Get an error message from the returned error code
				UFExtractor.GetErrorString(status, out m_strError);
				tbxMessage.AppendText("UFExtractor LoadImageFromBMPFile: " + m_strError + "\r\n");
				return false;
			}

			// Extracting template from an image file 
			status = Extractor.Extract(image, width, height, 500, Template, out TemplateSize, out quality);
			if (status == UFE_STATUS.UFE_OK)
			{
				tbxMessage.AppendText("UFE_Extract: OK\r\n");
			}
			else
			{
				// Get an error message from the returned error code
				UFExtractor.GetErrorString(status, out m_strError);
				tbxMessage.AppendText("UFExtractor Extract: " + m_strError + "\r\n");
				return false;
			}

			return true;
		}

		private void btnExtract_Click(object sender, System.EventArgs e)
		{
			UFExtractor Extractor = null;
			byte[] Template = new byte[MAX_TEMPLATE_SIZE];
			int TemplateSize;

			// Construct UFExtractor object with the mode according to the selected scanner type
			Extractor = new UFExtractor();
			Extractor.DetectCore = false; // because an image is used
			Extractor.TemplateSize = MAX_TEMPLATE_SIZE;
			Extractor.UseSIF = false;
			// Indexes 0 to 3 follow the combo box item order; if no item is selected the index is
			// -1, no case matches and Mode keeps the value the UFExtractor constructor gave it.
			switch (cbMode.SelectedIndex)
			{
				case 0:
					Extractor.Mode = UFE_MODE.UFE_MODE_SFR200;
					break;
				case 1:
					Extractor.Mode = UFE_MODE.UFE_MODE_SFR300;
					break;
				case 2:
					Extractor.Mode = UFE_MODE.UFE_MODE_SFR300v2;
					break;
				case 3:
					Extractor.Mode = UFE_MODE.UFE_MODE_GENERAL;
					break;
			}

			// Extract a template from an image
			if (ExtractTemplate(ref Extractor, Template, out TemplateSize))
			{
				tbxMessage.AppendText("Template extraction is succeeded\r\n");
			}
		}

		private void btnMatch_Click(object sender, System.EventArgs e)
		{
			UFExtractor Extractor = null;
			UFMatcher Matcher = null;
			UFM_STATUS matcherStatus;

			byte[] Template1 = new byte[MAX_TEMPLATE_SIZE];
			byte[] Template2 = new byte[MAX_TEMPLATE_SIZE];
			int TemplateSize1, TemplateSize2;
			bool match;

			// Construct UFExtractor object with the mode according to the selected scanner type
			Extractor = new UFExtractor();
			Extractor.DetectCore = false; // because an image is used
			Extractor.TemplateSize = MAX_TEMPLATE_SIZE;
			Extractor.UseSIF = false;
			// Same mapping as in the extract handler, so both templates are extracted in the
			// selected mode.
			switch (cbMode.SelectedIndex)
			{
				case 0:
					Extractor.Mode = UFE_MODE.UFE_MODE_SFR200;
					break;
				case 1:
					Extractor.Mode = UFE_MODE.UFE_MODE_SFR300;
					break;
				case 2:
					Extractor.Mode = UFE_MODE.UFE_MODE_SFR300v2;
					break;
				case 3:
					Extractor.Mode = UFE_MODE.UFE_MODE_GENERAL;
					break;
			}

			// Construct UFMatcher object without using SIF function 
			// because the features that generated by each scanner have different structures.
			Matcher = new UFMatcher();
			Matcher.SecurityLevel = 4;
			Matcher.UseSIF = false;

			// Extract a template from an image 
			if (!ExtractTemplate(ref Extractor, Template1, out TemplateSize1))
			{
				return;
			}

			// Extract the second template from an image 
			if (!ExtractTemplate(ref Extractor, Template2, out TemplateSize2))
			{
				return;
			}

			// Verifying two templates 
			matcherStatus = Matcher.Verify(Template1, TemplateSize1, Template2, TemplateSize2, out match);
			if (matcherStatus != UFM_STATUS.UFM_OK)
			{
				// Get an error message from the returned error code
				UFMatcher.GetErrorString(matcherStatus, out m_strError);
				tbxMessage.AppendText("UFMatcher Verify: " + m_strError + "\r\n");
				return;
			}

			if (match)
			{
				tbxMessage.AppendText("Verification succeed\r\n");
			}
			else
			{
				tbxMessage.AppendText("Verification failed\r\n");
			}
		}
	}
}
