// A small stand-in for the header and title panels of the wizard control that the install
// program's wizards are built on, written from their callers: they paint their texts and image.
using System.Drawing;
using System.Windows.Forms;

namespace Gui.Wizard
{
    public class Header : Panel
    {
        private string m_strTitle = string.Empty;
        private string m_strDescription = string.Empty;
        private Image m_image;

        public Header()
        {
            DoubleBuffered = true;
            ResizeRedraw = true;
        }

        public string Title
        {
            get { return m_strTitle; }
            set { m_strTitle = value; Invalidate(); }
        }

        public string Description
        {
            get { return m_strDescription; }
            set { m_strDescription = value; Invalidate(); }
        }

        public Image Image
        {
            get { return m_image; }
            set { m_image = value; Invalidate(); }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int nTextWidth = Width - 16;
            if (m_image != null)
            {
                e.Graphics.DrawImage(m_image, Width - m_image.Width - 8, (Height - m_image.Height) / 2, m_image.Width, m_image.Height);
                nTextWidth -= m_image.Width + 8;
            }
            using (Font bold = new Font(Font, FontStyle.Bold))
            {
                TextRenderer.DrawText(e.Graphics, m_strTitle, bold, new Rectangle(8, 8, nTextWidth, 18), ForeColor, TextFormatFlags.Left);
            }
            TextRenderer.DrawText(e.Graphics, m_strDescription, Font, new Rectangle(24, 28, nTextWidth - 16, Height - 30), ForeColor, TextFormatFlags.WordBreak);
            e.Graphics.DrawLine(SystemPens.ControlDark, 0, Height - 1, Width, Height - 1);
        }
    }

    public class InfoContainer : Panel
    {
        private string m_strPageTitle = string.Empty;
        private Image m_image;

        public InfoContainer()
        {
            DoubleBuffered = true;
            ResizeRedraw = true;
        }

        public string PageTitle
        {
            get { return m_strPageTitle; }
            set { m_strPageTitle = value; Invalidate(); }
        }

        public Image Image
        {
            get { return m_image; }
            set { m_image = value; Invalidate(); }
        }

        // Left edge of the text area, right of the image.
        protected int TextLeft
        {
            get { return ((m_image != null) ? m_image.Width : 0) + 16; }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (m_image != null)
            {
                e.Graphics.DrawImage(m_image, 0, 0, m_image.Width, m_image.Height);
            }
            using (Font title = new Font(Font.FontFamily, 14F, FontStyle.Bold))
            {
                TextRenderer.DrawText(e.Graphics, m_strPageTitle, title, new Rectangle(TextLeft, 16, Width - TextLeft - 8, 64), ForeColor, TextFormatFlags.WordBreak);
            }
        }
    }

    public class InfoPage : InfoContainer
    {
        private string m_strPageText = string.Empty;

        public string PageText
        {
            get { return m_strPageText; }
            set { m_strPageText = value; Invalidate(); }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            TextRenderer.DrawText(e.Graphics, m_strPageText, Font, new Rectangle(TextLeft, 88, Width - TextLeft - 8, Height - 96), ForeColor, TextFormatFlags.WordBreak);
        }
    }
}
