/*
 * Drives the UFE30_ImageDemo form through its buttons and checks the text it writes to its message
 * box. Each test image is a synthetic ridge pattern saved as a BMP into one temporary folder
 * shared by all tests. While a button's click runs, a timer watches for other visible forms and
 * answers each one as a file dialog, taking the next file from a queue.
 */
namespace Suprema
{
	using System;
	using System.Collections.Generic;
	using System.Drawing;
	using System.Drawing.Imaging;
	using System.IO;
	using System.Windows.Forms;
	using Xunit;

	public class FormTests
	{
		/// <summary>
		/// Created once under a random name. Tests that rebuild the same file name get identical
		/// pixels, so rewriting it does no harm.
		/// </summary>
		private static readonly string Folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;

		/// <summary>
		/// Draws ridges 8 pixels apart that run at the given angle in degrees, or a blank white
		/// image for null, into a BMP file of the temporary folder.
		/// </summary>
		private static string Image(string name, double? angle)
		{
			string path = Path.Combine(Folder, name);
			double radians = (angle ?? 0) * Math.PI / 180;
			using (Bitmap bitmap = new Bitmap(160, 160))
			{
				for (int y = 0; y < 160; y++)
				{
					for (int x = 0; x < 160; x++)
					{
						// The sine repeats every 8 pixels across the ridges and swings gray from
						// 28 to 228. For angle 0 only y counts, so rows 2 and 6 come out 228 and
						// 28.
						int gray = angle == null ? 255 : (int)(128 + 100 * Math.Sin((y * Math.Cos(radians) - x * Math.Sin(radians)) * Math.PI / 4));
						bitmap.SetPixel(x, y, Color.FromArgb(gray, gray, gray));
					}
				}
				bitmap.Save(path, ImageFormat.Bmp);
			}
			return path;
		}

		/// <summary>
		/// Shows the form, clicks the named button and answers each file dialog it opens with the
		/// next file, or cancels it for null. Returns the form's log.
		/// </summary>
		private static string Click(string button, params string[] files)
		{
			using (UFE30_ImageDemo form = new UFE30_ImageDemo())
			using (Timer timer = new Timer { Interval = 100 })
			{
				Queue<string> answers = new Queue<string>(files);
				form.Show();
				timer.Tick += (sender, e) =>
				{
					foreach (Form dialog in Application.OpenForms)
					{
						// Skipping the main form leaves only dialogs, and the break answers at
						// most one per tick.
						if (dialog != form && dialog.Visible && answers.Count > 0)
						{
							string file = answers.Dequeue();
							dialog.ActiveControl.Text = file;
							((Button)(file == null ? dialog.CancelButton : dialog.AcceptButton)).PerformClick();
							break;
						}
					}
				};
				// The timer has to run before the click, because PerformClick returns only once
				// the dialogs have closed.
				timer.Start();
				((Button)form.Controls[button]).PerformClick();
				return form.Controls["tbxMessage"].Text;
			}
		}

		[Fact]
		public void StartShowsGeneralMode()
		{
			using (UFE30_ImageDemo form = new UFE30_ImageDemo())
			{
				form.Show();
				Assert.Equal("GENERAL*", form.Controls["cbMode"].Text);
			}
		}

		[Fact]
		public void ExtractFromPrintSucceeds()
		{
			Assert.Equal("UFExtractor LoadImageFromBMPFile: OK\r\nUFE_Extract: OK\r\nTemplate extraction is succeeded\r\n",
				Click("btnExtract", Image("print.bmp", 30)));
		}

		[Fact]
		public void ExtractLogsEachMistakeWithoutSuccess()
		{
			// The file has a .bmp name but text content, so it exists yet fails the bitmap check.
			string text = Path.Combine(Folder, "x.bmp");
			File.WriteAllText(text, "not an image");

			Assert.Equal("Image file selection is cancelled by user\r\n", Click("btnExtract", (string)null));
			Assert.Equal("UFExtractor LoadImageFromBMPFile: The file is not a bitmap image\r\n", Click("btnExtract", text));
			// A white image loads fine but has no gradient, so no block counts as ridges.
			Assert.Equal("UFExtractor LoadImageFromBMPFile: OK\r\nUFExtractor Extract: No fingerprint is found in the image\r\n",
				Click("btnExtract", Image("blank.bmp", null)));
		}

		[Fact]
		public void MatchTellsSamePrintFromOther()
		{
			// Ridges at 30 and 120 degrees are a quarter turn apart, well beyond the matcher's
			// 15-degree tolerance.
			string print = Image("print.bmp", 30), other = Image("other.bmp", 120);

			Assert.EndsWith("Verification succeed\r\n", Click("btnMatch", print, print));
			Assert.EndsWith("Verification failed\r\n", Click("btnMatch", print, other));
			// Cancelling the first dialog ends the match, so only one answer is queued.
			Assert.Equal("Image file selection is cancelled by user\r\n", Click("btnMatch", (string)null));
		}
	}
}
