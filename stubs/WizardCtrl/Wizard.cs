// A small stand-in for the wizard control that the install program's wizards are built on,
// written from their callers: pages shown one at a time with Back, Next (Finish) and Cancel.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Gui.Wizard
{
    public delegate void PageEventHandler(object sender, PageEventArgs e);

    public class PageEventArgs : EventArgs
    {
        public PageEventArgs(WizardPage page)
        {
            Page = page;
        }

        public WizardPage Page { get; set; }
    }

    public class Wizard : UserControl
    {
        public delegate void FinishedEventHandler(object sender, EventArgs e);

        public event CancelEventHandler CloseFromCancel;
        public event FinishedEventHandler CloseFromFinished;

        private readonly List<WizardPage> m_pages = new List<WizardPage>();
        private readonly Panel m_pnlButtons = new Panel();
        private readonly Button m_btnBack = new Button();
        private readonly Button m_btnNext = new Button();
        private readonly Button m_btnCancel = new Button();
        private WizardPage m_page;

        public Wizard()
        {
            m_pnlButtons.Dock = DockStyle.Bottom;
            m_pnlButtons.Height = 48;
            m_btnBack.Text = "< Back";
            m_btnNext.Text = "Next >";
            m_btnCancel.Text = "Cancel";
            Button[] buttons = new Button[] { m_btnBack, m_btnNext, m_btnCancel };
            for (int i = 0; i < buttons.Length; i++)
            {
                buttons[i].Size = new Size(80, 26);
                buttons[i].Anchor = AnchorStyles.Top | AnchorStyles.Right;
                buttons[i].Location = new Point(m_pnlButtons.Width - 270 + i * 88, 11);
                m_pnlButtons.Controls.Add(buttons[i]);
            }
            m_btnBack.Click += delegate { Back(); };
            m_btnNext.Click += delegate { Next(); };
            m_btnCancel.Click += new EventHandler(btnCancel_Click);
            Controls.Add(m_pnlButtons);
        }

        public List<WizardPage> Pages
        {
            get { return m_pages; }
        }

        public WizardPage Page
        {
            get { return m_page; }
        }

        public bool NextEnabled
        {
            get { return m_btnNext.Enabled; }
            set { m_btnNext.Enabled = value; }
        }

        public bool BackEnabled
        {
            get { return m_btnBack.Enabled; }
            set { m_btnBack.Enabled = value; }
        }

        public void Next()
        {
            if (m_page == null)
            {
                return;
            }
            int index = m_pages.IndexOf(m_page);
            PageEventArgs e = new PageEventArgs((index + 1 < m_pages.Count) ? m_pages[index + 1] : null);
            m_page.RaiseCloseFromNext(this, e);
            if (m_page.IsFinishPage && (e.Page != m_page))
            {
                if (CloseFromFinished != null)
                {
                    CloseFromFinished(this, EventArgs.Empty);
                }
                CloseForm();
                return;
            }
            ShowPage(e.Page, true);
        }

        public void Back()
        {
            if (m_page == null)
            {
                return;
            }
            int index = m_pages.IndexOf(m_page);
            PageEventArgs e = new PageEventArgs((index > 0) ? m_pages[index - 1] : null);
            m_page.RaiseCloseFromBack(this, e);
            ShowPage(e.Page, false);
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            // Docked last in z-order, the buttons keep the bottom strip and the pages fill the rest.
            m_pnlButtons.SendToBack();
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            if ((m_page == null) && (m_pages.Count > 0))
            {
                ShowPage(m_pages[0], true);
            }
        }

        // The page is switched before its Show event, so a Show handler may call Next() or Back().
        private void ShowPage(WizardPage page, bool bFromNext)
        {
            if ((page == null) || (page == m_page))
            {
                return;
            }
            bool bFirst = (m_page == null);
            m_page = page;
            foreach (WizardPage p in m_pages)
            {
                p.Visible = (p == page);
            }
            m_btnBack.Enabled = (m_pages.IndexOf(page) > 0);
            m_btnNext.Enabled = true;
            m_btnNext.Text = page.IsFinishPage ? "Finish" : "Next >";
            if (!bFirst)
            {
                page.RaiseShow(this, bFromNext);
            }
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            CancelEventArgs args = new CancelEventArgs();
            if (CloseFromCancel != null)
            {
                CloseFromCancel(this, args);
            }
            if (!args.Cancel)
            {
                CloseForm();
            }
        }

        private void CloseForm()
        {
            Form form = FindForm();
            if (form != null)
            {
                form.Close();
            }
        }
    }

    public class WizardPage : Panel
    {
        public event PageEventHandler CloseFromNext;
        public event PageEventHandler CloseFromBack;
        public event EventHandler ShowFromNext;
        public event EventHandler ShowFromBack;

        public bool IsFinishPage { get; set; }

        internal void RaiseCloseFromNext(Wizard wizard, PageEventArgs e)
        {
            if (CloseFromNext != null)
            {
                CloseFromNext(wizard, e);
            }
        }

        internal void RaiseCloseFromBack(Wizard wizard, PageEventArgs e)
        {
            if (CloseFromBack != null)
            {
                CloseFromBack(wizard, e);
            }
        }

        internal void RaiseShow(Wizard wizard, bool bFromNext)
        {
            EventHandler handler = bFromNext ? ShowFromNext : ShowFromBack;
            if (handler != null)
            {
                handler(wizard, EventArgs.Empty);
            }
        }
    }
}
