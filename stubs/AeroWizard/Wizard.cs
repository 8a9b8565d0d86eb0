// Stand-in for the AeroWizard Windows Forms library: a wizard control that shows one page at a time with Back, Next and Cancel.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AeroWizard
{
    public enum WizardCommandButtonState { Enabled, Disabled, Hidden }

    public class WizardPageConfirmEventArgs : EventArgs
    {
        public bool Cancel { get; set; }
    }

    public class WizardPageInitEventArgs : EventArgs { }

    public class WizardPage : Panel
    {
        bool allowNext = true, allowCancel = true, showNext = true, showCancel = true, isFinishPage;
        internal WizardControl Owner;

        public WizardPage NextPage { get; set; }
        public bool AllowNext { get { return allowNext; } set { allowNext = value; Changed(); } }
        public bool AllowCancel { get { return allowCancel; } set { allowCancel = value; Changed(); } }
        public bool ShowNext { get { return showNext; } set { showNext = value; Changed(); } }
        public bool ShowCancel { get { return showCancel; } set { showCancel = value; Changed(); } }
        public bool IsFinishPage { get { return isFinishPage; } set { isFinishPage = value; Changed(); } }

        public event EventHandler<WizardPageInitEventArgs> Initialize;
        public event EventHandler<WizardPageConfirmEventArgs> Commit;
        public event EventHandler<WizardPageConfirmEventArgs> Rollback;

        void Changed()
        {
            if (Owner != null) Owner.UpdateButtons();
        }

        internal void OnInitialize() { Initialize?.Invoke(this, new WizardPageInitEventArgs()); }

        internal bool OnCommit()
        {
            var e = new WizardPageConfirmEventArgs();
            Commit?.Invoke(this, e);
            return !e.Cancel;
        }

        internal bool OnRollback()
        {
            var e = new WizardPageConfirmEventArgs();
            Rollback?.Invoke(this, e);
            return !e.Cancel;
        }
    }

    public class WizardControl : UserControl, ISupportInitialize
    {
        public class PageCollection : Collection<WizardPage>
        {
            readonly WizardControl owner;
            internal PageCollection(WizardControl owner) { this.owner = owner; }

            protected override void InsertItem(int index, WizardPage page)
            {
                base.InsertItem(index, page);
                page.Owner = owner;
                page.Visible = false;
                owner.content.Controls.Add(page);
            }
        }

        readonly Panel content = new Panel();
        readonly Label titleLabel = new Label(), headerLabel = new Label(), brandingLabel = new Label();
        readonly PictureBox iconBox = new PictureBox();
        readonly Button backButton = new Button(), nextButton = new Button(), cancelButton = new Button();
        readonly Stack<WizardPage> history = new Stack<WizardPage>();
        WizardPage selectedPage;
        Icon titleIcon;
        WizardCommandButtonState backButtonState = WizardCommandButtonState.Disabled;
        string nextButtonText = "Next";

        public WizardControl()
        {
            Pages = new PageCollection(this);
            Dock = DockStyle.Fill;
            titleLabel.SetBounds(28, 6, 560, 20);
            iconBox.SetBounds(6, 6, 16, 16);
            headerLabel.SetBounds(20, 34, 560, 24);
            headerLabel.Font = new Font(Font.FontFamily, 12F);
            backButton.Text = "Back";
            cancelButton.Text = "Cancel";
            backButton.Click += (s, e) => PreviousPage();
            nextButton.Click += (s, e) => NextPage();
            cancelButton.Click += (s, e) => Cancelled?.Invoke(this, EventArgs.Empty);
            Controls.AddRange(new Control[] { iconBox, titleLabel, headerLabel, content, brandingLabel, backButton, nextButton, cancelButton });
        }

        public PageCollection Pages { get; }
        public string Title { get { return titleLabel.Text; } set { titleLabel.Text = value; } }
        public Icon TitleIcon { get { return titleIcon; } set { titleIcon = value; iconBox.Image = value?.ToBitmap(); } }
        public string BrandingText { get { return brandingLabel.Text; } set { brandingLabel.Text = value; } }
        public WizardPage SelectedPage { get { return selectedPage; } }
        public WizardCommandButtonState BackButtonState { get { return backButtonState; } set { backButtonState = value; UpdateButtons(); } }
        public string NextButtonText { get { return nextButtonText; } set { nextButtonText = value; UpdateButtons(); } }

        public event EventHandler Cancelled;
        public event EventHandler Finished;
        public event EventHandler SelectedPageChanged;

        public void BeginInit() { }

        public void EndInit()
        {
            if (selectedPage == null && Pages.Count > 0) ShowPage(Pages[0]);
        }

        public void NextPage() { NextPage(null); }

        /// <summary>Commits the shown page, then finishes or moves to page (else its NextPage, else the next one in Pages).</summary>
        public void NextPage(WizardPage page)
        {
            WizardPage from = selectedPage;
            if (from == null || !from.OnCommit() || selectedPage != from) return;
            if (page == null && from.IsFinishPage)
            {
                Finished?.Invoke(this, EventArgs.Empty);
                return;
            }
            page = page ?? from.NextPage ?? (Pages.IndexOf(from) + 1 < Pages.Count ? Pages[Pages.IndexOf(from) + 1] : null);
            if (page == null) return;
            history.Push(from);
            ShowPage(page);
        }

        public void PreviousPage()
        {
            if (selectedPage == null || history.Count == 0 || !selectedPage.OnRollback()) return;
            ShowPage(history.Pop());
        }

        void ShowPage(WizardPage page)
        {
            if (selectedPage != null) selectedPage.Visible = false;
            selectedPage = page;
            headerLabel.Text = page.Text;
            page.Location = Point.Empty;
            page.Visible = true;
            backButtonState = history.Count > 0 ? WizardCommandButtonState.Enabled : WizardCommandButtonState.Disabled;
            UpdateButtons();
            page.OnInitialize();
            if (selectedPage == page) SelectedPageChanged?.Invoke(this, EventArgs.Empty);
        }

        internal void UpdateButtons()
        {
            WizardPage p = selectedPage;
            if (p == null) return;
            backButton.Visible = backButtonState != WizardCommandButtonState.Hidden;
            backButton.Enabled = backButtonState == WizardCommandButtonState.Enabled;
            // This stub always uses the caption "Finish" here and the fixed "Cancel" text, while
            // the AeroWizard control takes them from its FinishButtonText and CancelButtonText
            // properties.
            nextButton.Text = p.IsFinishPage ? "Finish" : nextButtonText;
            nextButton.Visible = p.ShowNext;
            nextButton.Enabled = p.AllowNext;
            cancelButton.Visible = p.ShowCancel;
            cancelButton.Enabled = p.AllowCancel;
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            int y = Height - 36;
            content.SetBounds(38, 64, Width - 44, y - 70);
            brandingLabel.SetBounds(10, y + 4, 300, 20);
            backButton.SetBounds(Width - 255, y, 75, 25);
            nextButton.SetBounds(Width - 170, y, 75, 25);
            cancelButton.SetBounds(Width - 85, y, 75, 25);
        }
    }
}
