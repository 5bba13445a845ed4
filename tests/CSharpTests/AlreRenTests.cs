/*
 * Shows the image analyzer control on a form, loads a 64 x 16 PNG with one white pixel from the
 * temp folder (SetImage must return 0), fits it to the screen and releases it before the file is
 * deleted.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using AlreRen;
using Xunit;

namespace CSharpTests
{
    public class AlreRenTests
    {
        [Fact]
        public void AnalyzerShowsAnImageFile()
        {
            string path = Path.Combine(Path.GetTempPath(), "alreren_test_" + Path.GetRandomFileName() + ".png");
            using (Bitmap bmp = new Bitmap(64, 16))
            {
                bmp.SetPixel(20, 3, Color.White);
                bmp.Save(path, ImageFormat.Png);
            }
            using (Form form = new Form())
            {
                ImageAnalyzerCtrl analyzer = new ImageAnalyzerCtrl();
                form.Controls.Add(analyzer);
                form.Show();
                Assert.Equal(0, analyzer.SetImage(path));
                analyzer.FitImageToScreen();
                // DoEvents lets the form handle the messages queued by Show and the fit while the
                // image is still loaded.
                Application.DoEvents();
                analyzer.ReleaseImage();
            }
            File.Delete(path);
        }
    }
}
