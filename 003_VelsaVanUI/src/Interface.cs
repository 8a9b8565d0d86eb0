/*
 * Drives a setup wizard that checks prerequisites, finds the game folder, lets the user pick
 * components and options, optionally links an account, then installs and ends on a success or
 * failure page. Most logic runs in page event handlers. Initialize handlers prepare a page, and
 * Commit handlers validate input and store choices in this form's fields.
 * wizardControl1_SelectedPageChanged acts on arrival at the component, summary and install pages.
 * Components are found by reflection as types implementing Component; wizardPage3_Commit fills
 * toInstall, which the summary lists and the install page runs in order through beginComponent and
 * endComponent, all on the UI thread.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Reflection;
using System.IO;
using Microsoft.Win32;
using System.Diagnostics;
using System.Threading;

namespace VelsaVan.UI
{
    public partial class Interface : Form
    {
        /// <summary>
        /// Fills the %VER and %PRODUCT placeholders in the welcome text and wizard title after the
        /// designer builds the controls. Field initializers run before this body, so productName
        /// and productVersion are already set. For example, the title "%PRODUCT %VER Setup Wizard"
        /// becomes productName, a space, productVersion and " Setup Wizard".
        /// </summary>
        public Interface()
        {
            InitializeComponent();
            label1.Text = label1.Text.Replace("%VER", productVersion);
            label1.Text = label1.Text.Replace("%PRODUCT", productName);
            wizardUI.Title = wizardUI.Title.Replace("%VER", productVersion);
            wizardUI.Title = wizardUI.Title.Replace("%PRODUCT", productName);

            Application.DoEvents();
        }
        /// <summary>
        /// Replaced on each visit to the folder page, either by a new GUID or by the contents of an
        /// existing GUID file in the detected folder, and shown in the summary.
        /// </summary>
        public string guid = ""; //Stores the current installation GUID.

        /// <summary>
        /// Copied from destFolder only on arrival at the component page, so later edits to the box
        /// are picked up only when that page is reached again.
        /// </summary>
        public string destination = "";
        private readonly string productName = "LCPD First Response";
        private readonly string productVersion = "0.95 RC2-R2";
        /// <summary>
        /// When true, login becomes mandatory, a tester permission check follows login, and the
        /// debug form is shown at load; with the value false those branches do not run.
        /// </summary>
        private readonly bool isBeta = false;
        public bool isLoggedin = false;
        /// <summary>
        /// Filled by wizardPage3_Commit with freshly created component instances, listed by the
        /// summary and installed in list order on the progress page.
        /// </summary>
        List<Component> toInstall = new List<Component>();
        /// <summary>
        /// Set from the configuration page's checkboxes on commit; here they feed the summary text.
        /// </summary>
        public bool callouts = true;
        public bool hardcore = false;
        /// <summary>
        /// Hold the credentials from the login page, copied only when a username was typed.
        /// </summary>
        public string sylaliaU = "", sylaliaP = "";

        /// <summary>
        /// Appends a line to the progress list and selects it, so the list scrolls to keep the
        /// newest entry visible.
        /// </summary>
        public void log(string text)
        {
            logBox.Items.Add(text);
            logBox.SelectedIndex = logBox.Items.Count - 1;
        }

        /// <summary>
        /// Runs after the wizard has already moved, so checks here happen on arrival rather than
        /// before leaving the previous page. The wait cursor is cleared first so a cursor left by
        /// the install step does not stay on other pages.
        /// </summary>
        private void wizardControl1_SelectedPageChanged(object sender, EventArgs e)
        {
            UseWaitCursor = false;
            if (wizardUI.SelectedPage == wizardPage3)
            {
                // An empty folder box sends the user straight back, since destination is needed
                // for the install paths.
                if (destFolder.Text == "") //Prevent going any further without checking the destination path
                {
                    MessageBox.Show("Please set this to your GTA IV installation folder!", wizardUI.BrandingText, MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    wizardUI.PreviousPage();
                    return;
                }
                destination = destFolder.Text;
            }
            else if (wizardUI.SelectedPage == wizardPage4)
            {
                // Rebuilds the summary from scratch on every arrival, so going back and changing
                // choices is reflected here.
                textBox1.Text = "GARROBEX Setup System Installation Summary" + Environment.NewLine;
                textBox1.Text += "Product: " + productName + " (version: " + productVersion + ")" + Environment.NewLine + Environment.NewLine;
                textBox1.Text += "Destination: " + destination + Environment.NewLine;
                textBox1.Text += "Language: " + Stuff.GetLang(language.Text) + Environment.NewLine;
                textBox1.Text += "Installation GUID: " + guid + Environment.NewLine;
                textBox1.Text += "The following installation components will be used: " + Environment.NewLine;

                foreach (Component c in toInstall)
                {
                    textBox1.Text += "- " + c.visibleName + Environment.NewLine;
                }

                textBox1.Text += Environment.NewLine;
                textBox1.Text += "Will link modsite.example account: " + Stuff.BooleanToOptions(this.isLoggedin, "No", "Yes") + Environment.NewLine;
                if (this.isLoggedin) textBox1.Text += "Link username: " + sylaliaU;
                textBox1.Text += Environment.NewLine + Environment.NewLine;
                textBox1.Text += "Hardcore Enabled: " + Stuff.BooleanToOptions(hardcore, "No", "Yes") + Environment.NewLine;
                textBox1.Text += "Callouts Enabled: " + Stuff.BooleanToOptions(callouts, "No", "Yes") + Environment.NewLine;

            }
            else if (wizardUI.SelectedPage == wizardPage6)
            {
                // Hides Back so the user cannot leave while installation runs; the whole install
                // runs synchronously inside this handler.
                wizardUI.BackButtonState = AeroWizard.WizardCommandButtonState.Hidden;
                UseWaitCursor = true;
                Application.DoEvents(); //Make sure the cursor actually updates...
                try
                {
                    foreach (Component c in toInstall)
                    {
                        // Each component must return true from beginComponent and then from
                        // endComponent. A false return or any exception is rethrown carrying the
                        // component's internalName and the inner stack trace, which stops the
                        // remaining components.
                        try
                        {
                            log("Installing: " + c.visibleName);
                            if (!c.beginComponent())
                                throw new Exception("Component install returned false.");

                            Application.DoEvents();
                            log("Invoking post installation method...");
                            if (!c.endComponent())
                                throw new Exception("Component post-install returned false.");

                            Application.DoEvents();
                            log("Component installed!");
                        }
                        catch (Exception ee)
                        {
                            throw new Exception("Installation component '" + c.internalName + "' error'd!" + Environment.NewLine + ee.StackTrace);
                        }
                    }

                    Application.DoEvents();
                    log("All selected components installed.");

                    log("Storing version information...");
                    // Written only after all components succeed; if the Scripts\LCPDFR folder
                    // under destination does not exist, File.WriteAllText throws and the run ends
                    // on the failure page.
                    File.WriteAllText(destination + "\\Scripts\\LCPDFR\\InstalledVersion.txt", productVersion);

                    UseWaitCursor = false;
                    log("Setup complete, installation successful.");
                    // Turns the marquee into a full block bar and enables Next, which the designer
                    // disabled on this page.
                    progressBar1.Value = 100;
                    progressBar1.Style = ProgressBarStyle.Blocks;
                    wizardPage6.ShowNext = true;
                    wizardPage6.AllowNext = true;
                    wizardUI.BackButtonState = AeroWizard.WizardCommandButtonState.Hidden;
                }
                catch (Exception ee)
                {
                    // Any failure, from a component or from writing the version file, puts the
                    // message and stack trace in the error box and jumps to the failure page.
                    this.errorLog.Text = ee.Message + Environment.NewLine + ee.StackTrace;
                    wizardUI.NextPage(wizardPage8);
                    wizardUI.BackButtonState = AeroWizard.WizardCommandButtonState.Hidden;
                }
            }
            else if (wizardUI.SelectedPage == wizardPage7)
            {
                wizardUI.BackButtonState = AeroWizard.WizardCommandButtonState.Hidden;
            }
        }

        private void folderChooser_HelpRequest(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Only an OK result copies the chosen path; cancelling leaves the current text, including
        /// any auto-detected folder, unchanged.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            if (folderChooser.ShowDialog() == DialogResult.OK)
            {
                destFolder.Text = folderChooser.SelectedPath;
            }
        }

        /// <summary>
        /// Exits the whole application rather than only closing this form.
        /// </summary>
        private void wizardControl1_Cancelled(object sender, EventArgs e)
        {
            Application.Exit();
        }

        private void linkLabel1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Process.Start("http://www.modsite.example");
        }

        private void linkLabel2_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            Process.Start("http://hub.modsite.example/mod/wiki/keys");
        }

        /// <summary>
        /// Reachable only if the hidden designer button is made visible. Copies the embedded banner
        /// resource to a fixed file path, and any exception is reported as a failure message.
        /// </summary>
        private void button2_Click(object sender, EventArgs e)
        {
            try
            {
                Stuff.ExtractResourceToPath("banner.png", "C:\\Users\\Alex\\Downloads\\b.png");
                MessageBox.Show("Resource extracted successfully!");
            }
            catch
            {
                MessageBox.Show("Resource extracted unsuccessfully! =(");
            }
        }

        private void wizardControl1_Finished(object sender, EventArgs e)
        {
            Application.Exit();
        }

        private void logBox_SelectedIndexChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Validates optional account linking when the user leaves the login page; setting e.Cancel
        /// keeps the wizard on this page. With an empty username nothing is checked unless isBeta
        /// is true. The requests block the UI thread, so DoEvents repaints the progress text before
        /// each one.
        /// </summary>
        private void wizardPage5_Commit(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {
            loginBar.Visible = true;
            loginBar.Style = ProgressBarStyle.Blocks;
            loginBar.Maximum = 100;
            loginText.Visible = true;
            loginText.Text = "Performing authentication...";

            if (sylaliaUser.Text != "")
            {
                sylaliaU = sylaliaUser.Text;
                sylaliaP = sylaliaPass.Text;
                string verify;
                Stuff.debugLog("Sending authentication request...", "modsite.example login");
                Application.DoEvents();

                verify = Stuff.verifyAuthentication(sylaliaU, sylaliaP);
                Stuff.debugLog("Got response: " + verify, "modsite.example login");
                // Only the exact string "SUCCESS" counts as a valid login; any other response is
                // treated as bad credentials.
                if (verify == "SUCCESS")
                {
                    isLoggedin = true;
                    if (isBeta)
                    {
                        loginBar.Value = 50;
                        loginText.Text = "Checking permissions...";
                        Application.DoEvents();

                        verify = Stuff.verifyTester(sylaliaU, sylaliaP);
                        Stuff.debugLog("checking for tester group perm");
                        if (verify == "SUCCESS")
                        {
                            isLoggedin = true;
                            Stuff.debugLog("OK tester group perm");
                        }
                        else
                        {
                            e.Cancel = true;
                            Stuff.debugLog(" no tester group perm");
                            MessageBox.Show("You are not a tester!", wizardUI.BrandingText, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }

                        // Pauses the UI thread for one second before the bar and text are hidden
                        // below.
                        Thread.Sleep(1000);
                    }
                }
                else
                {
                    MessageBox.Show("Invalid username or password.", wizardUI.BrandingText, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    e.Cancel = true;
                }
            }
            else
            {
                if (isBeta)
                {
                    e.Cancel = true;
                    MessageBox.Show("As this is a testing version, logging in is mandatory.", wizardUI.BrandingText, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
            // Runs whether or not the commit was cancelled, returning the bar and text to their
            // hidden starting state for the next attempt.
            loginBar.Visible = false;
            loginBar.Value = 0;
            loginText.Visible = false;
            loginText.Text = "Performing authentication...";

        }

        private void sylaliaPass_MaskInputRejected(object sender, MaskInputRejectedEventArgs e)
        {
        }

        /// <summary>
        /// Holds the checkboxes created for discovered components, in discovery order;
        /// wizardPage3_Commit matches them back to components by their text.
        /// </summary>
        List<CheckBox> cbSeries = new List<CheckBox>(); //Used to hold dynamic checkboxes.

        /// <summary>
        /// Set inside the loop, so if no components are found, the search runs again on the next
        /// visit.
        /// </summary>
        bool componentsAdded = false;

        /// <summary>
        /// Builds one checkbox per discovered component the first time the page initializes.
        /// </summary>
        private void wizardPage3_Initialize(object sender, AeroWizard.WizardPageInitEventArgs e)
        {
            if (componentsAdded) return; //We don't want to add them more than once...

            Stuff.debugLog("Searching for installation components...");
            // Finds every type in this assembly that implements the Component interface and has a
            // public parameterless constructor, and creates an instance of each. The query is
            // deferred, so Count below and the foreach each create their own set of instances.
            IEnumerable<Component> comp = from t in Assembly.GetExecutingAssembly().GetTypes()
                                          where t.GetInterfaces().Contains(typeof(Component)) && t.GetConstructor(Type.EmptyTypes) != null
                                          select Activator.CreateInstance(t) as Component;

            Stuff.debugLog("Found " + comp.Count() + " installation components.");

            // Checkboxes stack downward from (6, 49) in 20-pixel steps, so the first sits at y 49,
            // the second at 69 and the third at 89. This is the area where the hidden designer
            // checkboxes sit.
            int x = 6;
            int y = 49;
            int dy = 20;
            foreach (Component c in comp)
            {
                CheckBox cb = new CheckBox();
                cb.Text = c.visibleName;
                cb.Height = 19;
                cb.Width = 500;
                // A readOnly component gets a disabled box, so the user cannot change its
                // defaultChecked state.
                cb.Enabled = !c.readOnly;
                cb.Checked = c.defaultChecked;
                cb.Location = new Point(x, y);
                y += dy;
                wizardPage3.Controls.Add(cb);
                cbSeries.Add(cb);
                componentsAdded = true;
                Stuff.debugLog("Added checkbox for: " + c.internalName);
            }
        }

        /// <summary>
        /// Publishes this form through Stuff.interfaceRef and creates the debug form, showing it
        /// only when isBeta is true.
        /// </summary>
        private void Interface_Load(object sender, EventArgs e)
        {
            Stuff.interfaceRef = this;
            Stuff.debugRef = new DebugForm();
            if (isBeta) Stuff.debugRef.Show();
        }

        /// <summary>
        /// Rebuilds toInstall from the checked boxes each time the user leaves the component page,
        /// using fresh instances. A box matches a component when its text equals visibleName, so
        /// components sharing a visibleName are both added. After each checked box is matched,
        /// every component gathered so far gets onSelect with the whole list. A false return or an
        /// exception clears the list, cancels the page change and shows the message.
        /// </summary>
        private void wizardPage3_Commit(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {
            toInstall.Clear();
            IEnumerable<Component> comp = from t in Assembly.GetExecutingAssembly().GetTypes()
                                          where t.GetInterfaces().Contains(typeof(Component)) && t.GetConstructor(Type.EmptyTypes) != null
                                          select Activator.CreateInstance(t) as Component;

            Stuff.debugLog("Detecting which components to mark for installation...");
            foreach (CheckBox cb in cbSeries)
            {
                if (cb.Checked)
                {
                    foreach (Component c in comp)
                    {
                        if (cb.Text == c.visibleName)
                        {
                            Stuff.debugLog("Marking " + c.internalName + " for installation.");
                            toInstall.Add(c);
                        }
                    }

                    foreach (Component c in toInstall)
                    {
                        try
                        {
                            if (!c.onSelect(this.toInstall))
                            {
                                throw new Exception("Generic exception with component: " + c.visibleName);
                            }

                        }
                        catch (Exception ee)
                        {
                            toInstall.Clear();
                            e.Cancel = true;
                            MessageBox.Show("Error: " + ee.Message);
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Calls NextPage as soon as this page initializes, so the wizard moves past it; the icon
        /// setup below still runs afterwards.
        /// </summary>
        private void wizardPage11_Initialize(object sender, AeroWizard.WizardPageInitEventArgs e)
        {
            wizardUI.NextPage();
            Stuff.debugLog("rendering system icon bitmaps...");
            pictureBox1.Image = SystemIcons.Warning.ToBitmap();
            pictureBox2.Image = SystemIcons.Information.ToBitmap();
        }

        /// <summary>
        /// Resets the Next caption when leaving this page forward; the rollback handler does the
        /// same when going back.
        /// </summary>
        private void wizardPage11_Commit(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {
            this.wizardUI.NextButtonText = "Next";
        }

        private void wizardPage11_Rollback(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {
            this.wizardUI.NextButtonText = "Next";
        }

        /// <summary>
        /// Runs each time the folder page initializes. A new GUID is generated, then replaced by
        /// the GUID file's contents when the detected folder already has one.
        /// </summary>
        private void wizardPage2_Initialize(object sender, AeroWizard.WizardPageInitEventArgs e)
        {
            Guid guid = Guid.NewGuid();
            this.guid = guid.ToString(); //Generate a new GUID at the start of every install.
            Stuff.debugLog("Generated GUID for installation: " + guid);
            adIcon.Image = SystemIcons.Information.ToBitmap();

            Stuff.debugLog("Trying to automatically detect IV location...");
            try
            {
                // OpenSubKey returns null when the key is missing, so GetValue throws and the
                // catch treats it as failed detection. If the key exists without InstallFolder,
                // the default "" leaves the box empty and no message is shown. The empty check on
                // arrival at the component page then stops the user.
                RegistryKey key = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Rockstar Games\\Grand Theft Auto IV");
                string detinstalldir = key.GetValue("InstallFolder", "").ToString();
                destFolder.Text = detinstalldir;
                if (File.Exists(detinstalldir + "\\Scripts\\LCPDFR\\GUID"))
                {
                    this.guid = File.ReadAllText(detinstalldir + "\\Scripts\\LCPDFR\\GUID"); //We already have one, use it instead
                    Stuff.debugLog("Using pre-existing LCPDFR GUID: " + this.guid);
                }
                Stuff.debugLog("Detected IV path: " + detinstalldir);
            }
            catch (Exception)
            {
                adIcon.Visible = false;
                adLabel.Visible = false;
                Stuff.debugLog("Could not find IV path, informing user...");
                MessageBox.Show("Installation folder could not be automatically detected. Please set it manually.", wizardUI.BrandingText, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        private void wizardPage1_Initialize(object sender, AeroWizard.WizardPageInitEventArgs e)
        {

        }

        /// <summary>
        /// checkBox7 is labelled "Disable this", so callouts is its inverse: a ticked box turns
        /// callouts off.
        /// </summary>
        private void wizardPage10_Commit(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {
            this.hardcore = checkBox6.Checked;
            this.callouts = !checkBox7.Checked;
        }

        private void wizardPage12_Commit(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {
            hasChecked = true;
            wizardPage12.NextPage = wizardPage1;
        }

        bool hasChecked = false;
        /// <summary>
        /// Calls NextPage as soon as this first page initializes, moving the wizard on to its
        /// NextPage, the welcome page.
        /// </summary>
        private void wizardPage12_Initialize(object sender, AeroWizard.WizardPageInitEventArgs e)
        {
            wizardUI.NextPage();
        }

        /// <summary>
        /// Runs on every tick of timer1, which the designer enables with the default 100 ms
        /// interval. It keeps Back disabled while the first page is selected.
        /// </summary>
        private void timer1_Tick(object sender, EventArgs e)
        {
            if (wizardUI.SelectedPage == wizardPage12)
            {
                wizardUI.BackButtonState = AeroWizard.WizardCommandButtonState.Disabled;
            }
        }

        /// <summary>
        /// Checks three prerequisites and sets each status icon to a tick or an exclamation mark.
        /// Next is enabled only if all checks pass. The designer starts this page with AllowNext
        /// false, so a failed check leaves the user unable to continue.
        /// </summary>
        private void wizardPage14_Initialize(object sender, AeroWizard.WizardPageInitEventArgs e)
        {
            bool systemOk = true; //assume all is well
            wizardUI.NextButtonText = "Next";
            Stuff.debugLog("Checking for netframework");
            try
            {
                RegistryKey key = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\NET Framework Setup\\NDP\\v4\\Full");
                // The value is cast to int, so a missing key, a missing value or a non-integer
                // value throws and counts as failure. Any nonzero value passes systemOk, but only
                // exactly 1 shows the tick; a value of 2 passes with an exclamation icon.
                int keyData = (int)key.GetValue("Install");
                systemOk = Convert.ToBoolean(keyData);
                if (keyData == 1)
                {
                    pictureBox3.Image = global::VelsaVan.Properties.Resources.tick;
                }
                else
                {
                    pictureBox3.Image = global::VelsaVan.Properties.Resources.exclamation;
                }
            }
            catch (Exception)
            {
                pictureBox3.Image = global::VelsaVan.Properties.Resources.exclamation;
                systemOk = false;
            }


            Stuff.debugLog("Checking for vs2010 c++ runtime");
            try
            {
                RegistryKey key = Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\VisualStudio\\10.0\\VC\\VCRedist\\x86");
                int keyData = (int)key.GetValue("Installed");
                // Guarded so this check can only lower systemOk; it cannot restore it after the
                // first check failed.
                if (systemOk)
                    systemOk = Convert.ToBoolean(keyData);

                if (keyData == 1)
                {
                    pictureBox4.Image = global::VelsaVan.Properties.Resources.tick;
                }
                else
                {
                    pictureBox4.Image = global::VelsaVan.Properties.Resources.exclamation;
                }
            }
            catch (Exception)
            {
                pictureBox4.Image = global::VelsaVan.Properties.Resources.exclamation;
                systemOk = false;
            }

            Stuff.debugLog("checking for gfwl3.5");
            try
            {
                // Reads the version of xlive.dll in the system directory; a missing file throws
                // and counts as failure. A file version of 3.5 has major part 3 and passes.
                FileVersionInfo f = FileVersionInfo.GetVersionInfo(Environment.SystemDirectory + "\\xlive.dll");
                if (f.FileMajorPart >= 3)
                {
                    pictureBox6.Image = global::VelsaVan.Properties.Resources.tick;
                }
                else
                {
                    pictureBox6.Image = global::VelsaVan.Properties.Resources.exclamation;
                    systemOk = false;
                }
            }
            catch (Exception)
            {
                pictureBox6.Image = global::VelsaVan.Properties.Resources.exclamation;
                systemOk = false;
            }

            // This row always gets a tick; no check is made for it.
            pictureBox5.Image = global::VelsaVan.Properties.Resources.tick;

            if (systemOk)
            {
                label25.Text = "Everything's OK! Press Next to continue installation.";
                Stuff.debugLog("everything ok");
                wizardUI.SelectedPage.AllowNext = true;
            }
            else
            {
                label25.Text = "Please exit the installer and install/fix any errors above.";
                Stuff.debugLog("potential failure");
            }
        }

        private void label23_Click(object sender, EventArgs e)
        {

        }

        private void language_Click(object sender, EventArgs e)
        {
            MessageBox.Show("This is a fast-track release. Translations will follow in a future version.");
        }

        private void wizardPage14_Commit(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {

        }
    }
}
