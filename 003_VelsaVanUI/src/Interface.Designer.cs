namespace VelsaVan.UI
{
    partial class Interface
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Interface));
            this.wizardUI = new AeroWizard.WizardControl();
            this.wizardPage12 = new AeroWizard.WizardPage();
            this.authVerified = new System.Windows.Forms.TextBox();
            this.authBetaEnd = new System.Windows.Forms.TextBox();
            this.authIP = new System.Windows.Forms.TextBox();
            this.authUsername = new System.Windows.Forms.TextBox();
            this.label22 = new System.Windows.Forms.Label();
            this.label21 = new System.Windows.Forms.Label();
            this.label20 = new System.Windows.Forms.Label();
            this.label19 = new System.Windows.Forms.Label();
            this.label18 = new System.Windows.Forms.Label();
            this.wizardPage1 = new AeroWizard.WizardPage();
            this.button2 = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.wizardPage14 = new AeroWizard.WizardPage();
            this.pictureBox6 = new System.Windows.Forms.PictureBox();
            this.label28 = new System.Windows.Forms.Label();
            this.pictureBox5 = new System.Windows.Forms.PictureBox();
            this.label26 = new System.Windows.Forms.Label();
            this.label25 = new System.Windows.Forms.Label();
            this.pictureBox4 = new System.Windows.Forms.PictureBox();
            this.pictureBox3 = new System.Windows.Forms.PictureBox();
            this.label24 = new System.Windows.Forms.Label();
            this.label23 = new System.Windows.Forms.Label();
            this.wizardPage11 = new AeroWizard.WizardPage();
            this.label17 = new System.Windows.Forms.Label();
            this.label15 = new System.Windows.Forms.Label();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.label14 = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.wizardPage2 = new AeroWizard.WizardPage();
            this.adLabel = new System.Windows.Forms.Label();
            this.adIcon = new System.Windows.Forms.PictureBox();
            this.button1 = new System.Windows.Forms.Button();
            this.destFolder = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.wizardPage3 = new AeroWizard.WizardPage();
            this.label11 = new System.Windows.Forms.Label();
            this.checkBox5 = new System.Windows.Forms.CheckBox();
            this.checkBox4 = new System.Windows.Forms.CheckBox();
            this.checkBox3 = new System.Windows.Forms.CheckBox();
            this.checkBox2 = new System.Windows.Forms.CheckBox();
            this.checkBox1 = new System.Windows.Forms.CheckBox();
            this.label4 = new System.Windows.Forms.Label();
            this.wizardPage10 = new AeroWizard.WizardPage();
            this.label29 = new System.Windows.Forms.Label();
            this.language = new System.Windows.Forms.ComboBox();
            this.label27 = new System.Windows.Forms.Label();
            this.label16 = new System.Windows.Forms.Label();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.label13 = new System.Windows.Forms.Label();
            this.checkBox7 = new System.Windows.Forms.CheckBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.label12 = new System.Windows.Forms.Label();
            this.checkBox6 = new System.Windows.Forms.CheckBox();
            this.wizardPage5 = new AeroWizard.WizardPage();
            this.loginText = new System.Windows.Forms.Label();
            this.loginBar = new System.Windows.Forms.ProgressBar();
            this.sylaliaPass = new System.Windows.Forms.MaskedTextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.sylaliaUser = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.wizardPage4 = new AeroWizard.WizardPage();
            this.textBox1 = new System.Windows.Forms.TextBox();
            this.wizardPage6 = new AeroWizard.WizardPage();
            this.progressBar1 = new System.Windows.Forms.ProgressBar();
            this.logBox = new System.Windows.Forms.ListBox();
            this.wizardPage7 = new AeroWizard.WizardPage();
            this.linkLabel2 = new System.Windows.Forms.LinkLabel();
            this.linkLabel1 = new System.Windows.Forms.LinkLabel();
            this.label8 = new System.Windows.Forms.Label();
            this.wizardPage8 = new AeroWizard.WizardPage();
            this.label10 = new System.Windows.Forms.Label();
            this.errorLog = new System.Windows.Forms.TextBox();
            this.label9 = new System.Windows.Forms.Label();
            this.wizardPage9 = new AeroWizard.WizardPage();
            this.loadText = new System.Windows.Forms.Label();
            this.progressBar2 = new System.Windows.Forms.ProgressBar();
            this.folderChooser = new System.Windows.Forms.FolderBrowserDialog();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.wizardUI)).BeginInit();
            this.wizardPage12.SuspendLayout();
            this.wizardPage1.SuspendLayout();
            this.wizardPage14.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox6)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).BeginInit();
            this.wizardPage11.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.wizardPage2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.adIcon)).BeginInit();
            this.wizardPage3.SuspendLayout();
            this.wizardPage10.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.wizardPage5.SuspendLayout();
            this.wizardPage4.SuspendLayout();
            this.wizardPage6.SuspendLayout();
            this.wizardPage7.SuspendLayout();
            this.wizardPage8.SuspendLayout();
            this.wizardPage9.SuspendLayout();
            this.SuspendLayout();
            // 
            // wizardUI
            // 
            this.wizardUI.BrandingText = "Powered by GARROBEX Setup System";
            this.wizardUI.Location = new System.Drawing.Point(0, 0);
            this.wizardUI.Name = "wizardUI";
            this.wizardUI.Pages.Add(this.wizardPage12);
            this.wizardUI.Pages.Add(this.wizardPage1);
            this.wizardUI.Pages.Add(this.wizardPage14);
            this.wizardUI.Pages.Add(this.wizardPage11);
            this.wizardUI.Pages.Add(this.wizardPage2);
            this.wizardUI.Pages.Add(this.wizardPage3);
            this.wizardUI.Pages.Add(this.wizardPage10);
            this.wizardUI.Pages.Add(this.wizardPage5);
            this.wizardUI.Pages.Add(this.wizardPage4);
            this.wizardUI.Pages.Add(this.wizardPage6);
            this.wizardUI.Pages.Add(this.wizardPage7);
            this.wizardUI.Pages.Add(this.wizardPage8);
            this.wizardUI.Pages.Add(this.wizardPage9);
            this.wizardUI.Size = new System.Drawing.Size(611, 382);
            this.wizardUI.TabIndex = 0;
            this.wizardUI.Title = "%PRODUCT %VER Setup Wizard";
            this.wizardUI.TitleIcon = ((System.Drawing.Icon)(resources.GetObject("wizardUI.TitleIcon")));
            this.wizardUI.Cancelled += new System.EventHandler(this.wizardControl1_Cancelled);
            this.wizardUI.Finished += new System.EventHandler(this.wizardControl1_Finished);
            this.wizardUI.SelectedPageChanged += new System.EventHandler(this.wizardControl1_SelectedPageChanged);
            // 
            // wizardPage12
            // 
            this.wizardPage12.Controls.Add(this.authVerified);
            this.wizardPage12.Controls.Add(this.authBetaEnd);
            this.wizardPage12.Controls.Add(this.authIP);
            this.wizardPage12.Controls.Add(this.authUsername);
            this.wizardPage12.Controls.Add(this.label22);
            this.wizardPage12.Controls.Add(this.label21);
            this.wizardPage12.Controls.Add(this.label20);
            this.wizardPage12.Controls.Add(this.label19);
            this.wizardPage12.Controls.Add(this.label18);
            this.wizardPage12.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.wizardPage12.Name = "wizardPage12";
            this.wizardPage12.NextPage = this.wizardPage1;
            this.wizardPage12.Size = new System.Drawing.Size(564, 230);
            this.wizardPage12.TabIndex = 11;
            this.wizardPage12.Text = "Installer Authentication Details";
            this.wizardPage12.Commit += new System.EventHandler<AeroWizard.WizardPageConfirmEventArgs>(this.wizardPage12_Commit);
            this.wizardPage12.Initialize += new System.EventHandler<AeroWizard.WizardPageInitEventArgs>(this.wizardPage12_Initialize);
            // 
            // authVerified
            // 
            this.authVerified.Location = new System.Drawing.Point(104, 196);
            this.authVerified.Name = "authVerified";
            this.authVerified.ReadOnly = true;
            this.authVerified.Size = new System.Drawing.Size(335, 23);
            this.authVerified.TabIndex = 8;
            // 
            // authBetaEnd
            // 
            this.authBetaEnd.Location = new System.Drawing.Point(104, 104);
            this.authBetaEnd.Name = "authBetaEnd";
            this.authBetaEnd.ReadOnly = true;
            this.authBetaEnd.Size = new System.Drawing.Size(335, 23);
            this.authBetaEnd.TabIndex = 7;
            // 
            // authIP
            // 
            this.authIP.Location = new System.Drawing.Point(104, 79);
            this.authIP.Name = "authIP";
            this.authIP.ReadOnly = true;
            this.authIP.Size = new System.Drawing.Size(335, 23);
            this.authIP.TabIndex = 6;
            // 
            // authUsername
            // 
            this.authUsername.Location = new System.Drawing.Point(104, 55);
            this.authUsername.Name = "authUsername";
            this.authUsername.ReadOnly = true;
            this.authUsername.Size = new System.Drawing.Size(335, 23);
            this.authUsername.TabIndex = 5;
            // 
            // label22
            // 
            this.label22.AutoSize = true;
            this.label22.Location = new System.Drawing.Point(7, 199);
            this.label22.Name = "label22";
            this.label22.Size = new System.Drawing.Size(62, 15);
            this.label22.TabIndex = 4;
            this.label22.Text = "Signed by:";
            // 
            // label21
            // 
            this.label21.AutoSize = true;
            this.label21.Location = new System.Drawing.Point(7, 107);
            this.label21.Name = "label21";
            this.label21.Size = new System.Drawing.Size(81, 15);
            this.label21.TabIndex = 3;
            this.label21.Text = "Beta Test End:";
            // 
            // label20
            // 
            this.label20.AutoSize = true;
            this.label20.Location = new System.Drawing.Point(7, 82);
            this.label20.Name = "label20";
            this.label20.Size = new System.Drawing.Size(65, 15);
            this.label20.TabIndex = 2;
            this.label20.Text = "IP Address:";
            // 
            // label19
            // 
            this.label19.AutoSize = true;
            this.label19.Location = new System.Drawing.Point(7, 58);
            this.label19.Name = "label19";
            this.label19.Size = new System.Drawing.Size(63, 15);
            this.label19.TabIndex = 1;
            this.label19.Text = "Username:";
            // 
            // label18
            // 
            this.label18.AutoSize = true;
            this.label18.Location = new System.Drawing.Point(4, 4);
            this.label18.Name = "label18";
            this.label18.Size = new System.Drawing.Size(417, 30);
            this.label18.TabIndex = 0;
            this.label18.Text = "This release is digitally marked with your account information.\r\nPlease check it" +
                " is correct below and report any errors on the beta tester forum.";
            // 
            // wizardPage1
            // 
            this.wizardPage1.Controls.Add(this.button2);
            this.wizardPage1.Controls.Add(this.label1);
            this.wizardPage1.Name = "wizardPage1";
            this.wizardPage1.Size = new System.Drawing.Size(564, 230);
            this.wizardPage1.TabIndex = 0;
            this.wizardPage1.Text = "Welcome to the GARROBEX Media setup wizard";
            this.wizardPage1.Initialize += new System.EventHandler<AeroWizard.WizardPageInitEventArgs>(this.wizardPage1_Initialize);
            // 
            // button2
            // 
            this.button2.Location = new System.Drawing.Point(475, 130);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(75, 77);
            this.button2.TabIndex = 1;
            this.button2.Text = "Test Resource Extraction";
            this.button2.UseVisualStyleBackColor = true;
            this.button2.Visible = false;
            this.button2.Click += new System.EventHandler(this.button2_Click);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(564, 151);
            this.label1.TabIndex = 0;
            this.label1.Text = resources.GetString("label1.Text");
            // 
            // wizardPage14
            // 
            this.wizardPage14.AllowNext = false;
            this.wizardPage14.Controls.Add(this.pictureBox6);
            this.wizardPage14.Controls.Add(this.label28);
            this.wizardPage14.Controls.Add(this.pictureBox5);
            this.wizardPage14.Controls.Add(this.label26);
            this.wizardPage14.Controls.Add(this.label25);
            this.wizardPage14.Controls.Add(this.pictureBox4);
            this.wizardPage14.Controls.Add(this.pictureBox3);
            this.wizardPage14.Controls.Add(this.label24);
            this.wizardPage14.Controls.Add(this.label23);
            this.wizardPage14.Name = "wizardPage14";
            this.wizardPage14.Size = new System.Drawing.Size(564, 230);
            this.wizardPage14.TabIndex = 13;
            this.wizardPage14.Text = "System compatibility";
            this.wizardPage14.Commit += new System.EventHandler<AeroWizard.WizardPageConfirmEventArgs>(this.wizardPage14_Commit);
            this.wizardPage14.Initialize += new System.EventHandler<AeroWizard.WizardPageInitEventArgs>(this.wizardPage14_Initialize);
            // 
            // pictureBox6
            // 
            this.pictureBox6.Location = new System.Drawing.Point(475, 108);
            this.pictureBox6.Name = "pictureBox6";
            this.pictureBox6.Size = new System.Drawing.Size(16, 16);
            this.pictureBox6.TabIndex = 11;
            this.pictureBox6.TabStop = false;
            // 
            // label28
            // 
            this.label28.AutoSize = true;
            this.label28.Location = new System.Drawing.Point(27, 108);
            this.label28.Name = "label28";
            this.label28.Size = new System.Drawing.Size(228, 15);
            this.label28.TabIndex = 10;
            this.label28.Text = "Games for Windows Live Redistributable 3";
            // 
            // pictureBox5
            // 
            this.pictureBox5.Location = new System.Drawing.Point(475, 82);
            this.pictureBox5.Name = "pictureBox5";
            this.pictureBox5.Size = new System.Drawing.Size(16, 16);
            this.pictureBox5.TabIndex = 9;
            this.pictureBox5.TabStop = false;
            // 
            // label26
            // 
            this.label26.AutoSize = true;
            this.label26.Location = new System.Drawing.Point(27, 83);
            this.label26.Name = "label26";
            this.label26.Size = new System.Drawing.Size(145, 15);
            this.label26.TabIndex = 8;
            this.label26.Text = "Legitimate copy of GTA IV";
            // 
            // label25
            // 
            this.label25.AutoSize = true;
            this.label25.Location = new System.Drawing.Point(30, 175);
            this.label25.Name = "label25";
            this.label25.Size = new System.Drawing.Size(67, 15);
            this.label25.TabIndex = 7;
            this.label25.Text = "%RESULT%";
            // 
            // pictureBox4
            // 
            this.pictureBox4.Location = new System.Drawing.Point(475, 56);
            this.pictureBox4.Name = "pictureBox4";
            this.pictureBox4.Size = new System.Drawing.Size(16, 16);
            this.pictureBox4.TabIndex = 6;
            this.pictureBox4.TabStop = false;
            // 
            // pictureBox3
            // 
            this.pictureBox3.Location = new System.Drawing.Point(475, 30);
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.Size = new System.Drawing.Size(16, 16);
            this.pictureBox3.TabIndex = 5;
            this.pictureBox3.TabStop = false;
            // 
            // label24
            // 
            this.label24.AutoSize = true;
            this.label24.Location = new System.Drawing.Point(27, 57);
            this.label24.Name = "label24";
            this.label24.Size = new System.Drawing.Size(174, 15);
            this.label24.TabIndex = 4;
            this.label24.Text = "Visual C++ 2010 Redistributable";
            // 
            // label23
            // 
            this.label23.AutoSize = true;
            this.label23.Location = new System.Drawing.Point(27, 31);
            this.label23.Name = "label23";
            this.label23.Size = new System.Drawing.Size(165, 15);
            this.label23.TabIndex = 2;
            this.label23.Text = ".NET Framework 4: Full Profile";
            this.label23.Click += new System.EventHandler(this.label23_Click);
            // 
            // wizardPage11
            // 
            this.wizardPage11.Controls.Add(this.label17);
            this.wizardPage11.Controls.Add(this.label15);
            this.wizardPage11.Controls.Add(this.pictureBox2);
            this.wizardPage11.Controls.Add(this.label14);
            this.wizardPage11.Controls.Add(this.pictureBox1);
            this.wizardPage11.Name = "wizardPage11";
            this.wizardPage11.Size = new System.Drawing.Size(564, 229);
            this.wizardPage11.TabIndex = 10;
            this.wizardPage11.Text = "Important information";
            this.wizardPage11.Commit += new System.EventHandler<AeroWizard.WizardPageConfirmEventArgs>(this.wizardPage11_Commit);
            this.wizardPage11.Initialize += new System.EventHandler<AeroWizard.WizardPageInitEventArgs>(this.wizardPage11_Initialize);
            this.wizardPage11.Rollback += new System.EventHandler<AeroWizard.WizardPageConfirmEventArgs>(this.wizardPage11_Rollback);
            // 
            // label17
            // 
            this.label17.AutoSize = true;
            this.label17.Font = new System.Drawing.Font("Segoe UI", 48F, ((System.Drawing.FontStyle)((System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic))), System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label17.Location = new System.Drawing.Point(12, 55);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(494, 86);
            this.label17.TabIndex = 4;
            this.label17.Text = "** REMOVED **";
            // 
            // label15
            // 
            this.label15.Location = new System.Drawing.Point(55, 144);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(460, 50);
            this.label15.TabIndex = 3;
            this.label15.Text = "You can restore removed functionality by deleting \'xlive.dll\' in your GTA IV fol" +
                "der.\r\nTo play LCPD First Response after this, restore \'xlive.dll\' or run the LC" +
                "PD First Response installation again.";
            // 
            // pictureBox2
            // 
            this.pictureBox2.Location = new System.Drawing.Point(13, 144);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(48, 50);
            this.pictureBox2.TabIndex = 2;
            this.pictureBox2.TabStop = false;
            // 
            // label14
            // 
            this.label14.Location = new System.Drawing.Point(55, 16);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(472, 67);
            this.label14.TabIndex = 1;
            this.label14.Text = resources.GetString("label14.Text");
            // 
            // pictureBox1
            // 
            this.pictureBox1.Location = new System.Drawing.Point(13, 16);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(48, 50);
            this.pictureBox1.TabIndex = 0;
            this.pictureBox1.TabStop = false;
            // 
            // wizardPage2
            // 
            this.wizardPage2.Controls.Add(this.adLabel);
            this.wizardPage2.Controls.Add(this.adIcon);
            this.wizardPage2.Controls.Add(this.button1);
            this.wizardPage2.Controls.Add(this.destFolder);
            this.wizardPage2.Controls.Add(this.label3);
            this.wizardPage2.Controls.Add(this.label2);
            this.wizardPage2.Name = "wizardPage2";
            this.wizardPage2.Size = new System.Drawing.Size(564, 229);
            this.wizardPage2.TabIndex = 1;
            this.wizardPage2.Text = "Choose your GTA IV directory";
            this.wizardPage2.Initialize += new System.EventHandler<AeroWizard.WizardPageInitEventArgs>(this.wizardPage2_Initialize);
            // 
            // adLabel
            // 
            this.adLabel.AutoSize = true;
            this.adLabel.Location = new System.Drawing.Point(48, 157);
            this.adLabel.Name = "adLabel";
            this.adLabel.Size = new System.Drawing.Size(272, 15);
            this.adLabel.TabIndex = 5;
            this.adLabel.Text = "The installation folder was automatically detected.";
            // 
            // adIcon
            // 
            this.adIcon.Location = new System.Drawing.Point(10, 147);
            this.adIcon.Name = "adIcon";
            this.adIcon.Size = new System.Drawing.Size(48, 50);
            this.adIcon.TabIndex = 4;
            this.adIcon.TabStop = false;
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(437, 69);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(86, 23);
            this.button1.TabIndex = 3;
            this.button1.Text = "Browse";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // destFolder
            // 
            this.destFolder.Location = new System.Drawing.Point(117, 69);
            this.destFolder.Name = "destFolder";
            this.destFolder.Size = new System.Drawing.Size(313, 23);
            this.destFolder.TabIndex = 2;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(7, 72);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(104, 15);
            this.label3.TabIndex = 1;
            this.label3.Text = "Destination folder:";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(4, 4);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(446, 15);
            this.label2.TabIndex = 0;
            this.label2.Text = "The installer needs to modify your GTA IV installation to setup LCPD First Respon" +
                "se.";
            // 
            // wizardPage3
            // 
            this.wizardPage3.Controls.Add(this.label11);
            this.wizardPage3.Controls.Add(this.checkBox5);
            this.wizardPage3.Controls.Add(this.checkBox4);
            this.wizardPage3.Controls.Add(this.checkBox3);
            this.wizardPage3.Controls.Add(this.checkBox2);
            this.wizardPage3.Controls.Add(this.checkBox1);
            this.wizardPage3.Controls.Add(this.label4);
            this.wizardPage3.Name = "wizardPage3";
            this.wizardPage3.Size = new System.Drawing.Size(564, 229);
            this.wizardPage3.TabIndex = 2;
            this.wizardPage3.Text = "What should we install?";
            this.wizardPage3.Commit += new System.EventHandler<AeroWizard.WizardPageConfirmEventArgs>(this.wizardPage3_Commit);
            this.wizardPage3.Initialize += new System.EventHandler<AeroWizard.WizardPageInitEventArgs>(this.wizardPage3_Initialize);
            // 
            // label11
            // 
            this.label11.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label11.ForeColor = System.Drawing.Color.Red;
            this.label11.Location = new System.Drawing.Point(322, 54);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(210, 143);
            this.label11.TabIndex = 6;
            this.label11.Text = resources.GetString("label11.Text");
            this.label11.Visible = false;
            // 
            // checkBox5
            // 
            this.checkBox5.AutoSize = true;
            this.checkBox5.Location = new System.Drawing.Point(6, 149);
            this.checkBox5.Name = "checkBox5";
            this.checkBox5.Size = new System.Drawing.Size(110, 19);
            this.checkBox5.TabIndex = 5;
            this.checkBox5.Text = "C++ Scripthook";
            this.checkBox5.UseVisualStyleBackColor = true;
            this.checkBox5.Visible = false;
            // 
            // checkBox4
            // 
            this.checkBox4.AutoSize = true;
            this.checkBox4.Location = new System.Drawing.Point(6, 124);
            this.checkBox4.Name = "checkBox4";
            this.checkBox4.Size = new System.Drawing.Size(186, 19);
            this.checkBox4.TabIndex = 4;
            this.checkBox4.Text = "ASI loader (dsound ASI loader)";
            this.checkBox4.UseVisualStyleBackColor = true;
            this.checkBox4.Visible = false;
            // 
            // checkBox3
            // 
            this.checkBox3.AutoSize = true;
            this.checkBox3.Location = new System.Drawing.Point(6, 99);
            this.checkBox3.Name = "checkBox3";
            this.checkBox3.Size = new System.Drawing.Size(111, 19);
            this.checkBox3.TabIndex = 3;
            this.checkBox3.Text = ".NET Scripthook";
            this.checkBox3.UseVisualStyleBackColor = true;
            this.checkBox3.Visible = false;
            // 
            // checkBox2
            // 
            this.checkBox2.AutoSize = true;
            this.checkBox2.Checked = true;
            this.checkBox2.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBox2.Enabled = false;
            this.checkBox2.Location = new System.Drawing.Point(6, 74);
            this.checkBox2.Name = "checkBox2";
            this.checkBox2.Size = new System.Drawing.Size(108, 19);
            this.checkBox2.TabIndex = 2;
            this.checkBox2.Text = "AdvancedHook";
            this.checkBox2.UseVisualStyleBackColor = true;
            this.checkBox2.Visible = false;
            // 
            // checkBox1
            // 
            this.checkBox1.AutoSize = true;
            this.checkBox1.Checked = true;
            this.checkBox1.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBox1.Enabled = false;
            this.checkBox1.Location = new System.Drawing.Point(6, 49);
            this.checkBox1.Name = "checkBox1";
            this.checkBox1.Size = new System.Drawing.Size(133, 19);
            this.checkBox1.TabIndex = 1;
            this.checkBox1.Text = "LCPD First Response";
            this.checkBox1.UseVisualStyleBackColor = true;
            this.checkBox1.Visible = false;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(3, 14);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(448, 15);
            this.label4.TabIndex = 0;
            this.label4.Text = "If you are unsure as to what components to install, tick all the boxes except xli" +
                "veless.";
            // 
            // wizardPage10
            // 
            this.wizardPage10.Controls.Add(this.label29);
            this.wizardPage10.Controls.Add(this.language);
            this.wizardPage10.Controls.Add(this.label27);
            this.wizardPage10.Controls.Add(this.label16);
            this.wizardPage10.Controls.Add(this.groupBox2);
            this.wizardPage10.Controls.Add(this.groupBox1);
            this.wizardPage10.Name = "wizardPage10";
            this.wizardPage10.Size = new System.Drawing.Size(564, 229);
            this.wizardPage10.TabIndex = 9;
            this.wizardPage10.Text = "Configure LCPD First Response";
            this.wizardPage10.Commit += new System.EventHandler<AeroWizard.WizardPageConfirmEventArgs>(this.wizardPage10_Commit);
            // 
            // label29
            // 
            this.label29.AutoSize = true;
            this.label29.Font = new System.Drawing.Font("Segoe UI", 6F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label29.Location = new System.Drawing.Point(273, 218);
            this.label29.Name = "label29";
            this.label29.Size = new System.Drawing.Size(288, 11);
            this.label29.TabIndex = 6;
            this.label29.Text = "More advanced settings are available by editing FirstResponse.ini after installat" +
                "ion.";
            // 
            // language
            // 
            this.language.Enabled = false;
            this.language.FormattingEnabled = true;
            this.language.Items.AddRange(new object[] {
            "English",
            "German (de-DE)",
            "French (fr-FR)",
            "Bavarian (bar-DE)",
            "Finnish (fi-FI)",
            "Danish (dk-DK)",
            "Nederlands, Vlaams (nl-NL)"});
            this.language.Location = new System.Drawing.Point(98, 194);
            this.language.Name = "language";
            this.language.Size = new System.Drawing.Size(171, 23);
            this.language.TabIndex = 5;
            this.language.Text = "English";
            this.language.Click += new System.EventHandler(this.language_Click);
            // 
            // label27
            // 
            this.label27.AutoSize = true;
            this.label27.Location = new System.Drawing.Point(13, 197);
            this.label27.Name = "label27";
            this.label27.Size = new System.Drawing.Size(65, 15);
            this.label27.TabIndex = 4;
            this.label27.Text = "Language: ";
            // 
            // label16
            // 
            this.label16.AutoSize = true;
            this.label16.Location = new System.Drawing.Point(4, 183);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(0, 15);
            this.label16.TabIndex = 3;
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.label13);
            this.groupBox2.Controls.Add(this.checkBox7);
            this.groupBox2.Location = new System.Drawing.Point(289, 3);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(240, 177);
            this.groupBox2.TabIndex = 2;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Callouts";
            // 
            // label13
            // 
            this.label13.Location = new System.Drawing.Point(6, 19);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(228, 126);
            this.label13.TabIndex = 1;
            this.label13.Text = resources.GetString("label13.Text");
            // 
            // checkBox7
            // 
            this.checkBox7.AutoSize = true;
            this.checkBox7.Location = new System.Drawing.Point(148, 152);
            this.checkBox7.Name = "checkBox7";
            this.checkBox7.Size = new System.Drawing.Size(86, 19);
            this.checkBox7.TabIndex = 0;
            this.checkBox7.Text = "Disable this";
            this.checkBox7.UseVisualStyleBackColor = true;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.label12);
            this.groupBox1.Controls.Add(this.checkBox6);
            this.groupBox1.Location = new System.Drawing.Point(4, 3);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(240, 177);
            this.groupBox1.TabIndex = 1;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Hardcore Mode";
            // 
            // label12
            // 
            this.label12.Location = new System.Drawing.Point(6, 19);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(228, 126);
            this.label12.TabIndex = 1;
            this.label12.Text = "Hardcore makes LCPDFR gameplay exceedingly difficult and has been known to challen" +
                "ge the developers - enable at your own peril.";
            // 
            // checkBox6
            // 
            this.checkBox6.AutoSize = true;
            this.checkBox6.Location = new System.Drawing.Point(151, 148);
            this.checkBox6.Name = "checkBox6";
            this.checkBox6.Size = new System.Drawing.Size(83, 19);
            this.checkBox6.TabIndex = 0;
            this.checkBox6.Text = "Enable this";
            this.checkBox6.UseVisualStyleBackColor = true;
            // 
            // wizardPage5
            // 
            this.wizardPage5.Controls.Add(this.loginText);
            this.wizardPage5.Controls.Add(this.loginBar);
            this.wizardPage5.Controls.Add(this.sylaliaPass);
            this.wizardPage5.Controls.Add(this.label7);
            this.wizardPage5.Controls.Add(this.sylaliaUser);
            this.wizardPage5.Controls.Add(this.label6);
            this.wizardPage5.Controls.Add(this.label5);
            this.wizardPage5.Name = "wizardPage5";
            this.wizardPage5.Size = new System.Drawing.Size(564, 229);
            this.wizardPage5.TabIndex = 4;
            this.wizardPage5.Text = "modsite.example Login";
            this.wizardPage5.Commit += new System.EventHandler<AeroWizard.WizardPageConfirmEventArgs>(this.wizardPage5_Commit);
            // 
            // loginText
            // 
            this.loginText.Location = new System.Drawing.Point(11, 163);
            this.loginText.Name = "loginText";
            this.loginText.Size = new System.Drawing.Size(483, 21);
            this.loginText.TabIndex = 6;
            this.loginText.Text = "label11";
            this.loginText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.loginText.Visible = false;
            // 
            // loginBar
            // 
            this.loginBar.Location = new System.Drawing.Point(11, 187);
            this.loginBar.Name = "loginBar";
            this.loginBar.Size = new System.Drawing.Size(483, 23);
            this.loginBar.TabIndex = 5;
            this.loginBar.Visible = false;
            // 
            // sylaliaPass
            // 
            this.sylaliaPass.Location = new System.Drawing.Point(76, 90);
            this.sylaliaPass.Name = "sylaliaPass";
            this.sylaliaPass.Size = new System.Drawing.Size(417, 23);
            this.sylaliaPass.TabIndex = 4;
            this.sylaliaPass.UseSystemPasswordChar = true;
            this.sylaliaPass.MaskInputRejected += new System.Windows.Forms.MaskInputRejectedEventHandler(this.sylaliaPass_MaskInputRejected);
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(8, 93);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(60, 15);
            this.label7.TabIndex = 3;
            this.label7.Text = "Password:";
            // 
            // sylaliaUser
            // 
            this.sylaliaUser.Location = new System.Drawing.Point(76, 61);
            this.sylaliaUser.Name = "sylaliaUser";
            this.sylaliaUser.Size = new System.Drawing.Size(417, 23);
            this.sylaliaUser.TabIndex = 2;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(7, 64);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(63, 15);
            this.label6.TabIndex = 1;
            this.label6.Text = "Username:";
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(4, 15);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(490, 30);
            this.label5.TabIndex = 0;
            this.label5.Text = "Link your account to LCPD First Response\'s website to view and report your statis" +
                "tics online.\r\nLinking your account is optional. If you don\'t want to link your a" +
                "ccount, just press Next.";
            // 
            // wizardPage4
            // 
            this.wizardPage4.Controls.Add(this.textBox1);
            this.wizardPage4.Name = "wizardPage4";
            this.wizardPage4.Size = new System.Drawing.Size(564, 229);
            this.wizardPage4.TabIndex = 3;
            this.wizardPage4.Text = "Summary";
            // 
            // textBox1
            // 
            this.textBox1.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.textBox1.Location = new System.Drawing.Point(3, 3);
            this.textBox1.Multiline = true;
            this.textBox1.Name = "textBox1";
            this.textBox1.ReadOnly = true;
            this.textBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.textBox1.Size = new System.Drawing.Size(527, 223);
            this.textBox1.TabIndex = 0;
            // 
            // wizardPage6
            // 
            this.wizardPage6.AllowCancel = false;
            this.wizardPage6.AllowNext = false;
            this.wizardPage6.Controls.Add(this.progressBar1);
            this.wizardPage6.Controls.Add(this.logBox);
            this.wizardPage6.Name = "wizardPage6";
            this.wizardPage6.Size = new System.Drawing.Size(564, 230);
            this.wizardPage6.TabIndex = 5;
            this.wizardPage6.Text = "Installation progress";
            // 
            // progressBar1
            // 
            this.progressBar1.Location = new System.Drawing.Point(4, 204);
            this.progressBar1.Name = "progressBar1";
            this.progressBar1.Size = new System.Drawing.Size(531, 23);
            this.progressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.progressBar1.TabIndex = 1;
            // 
            // logBox
            // 
            this.logBox.FormattingEnabled = true;
            this.logBox.ItemHeight = 15;
            this.logBox.Location = new System.Drawing.Point(4, 13);
            this.logBox.Name = "logBox";
            this.logBox.ScrollAlwaysVisible = true;
            this.logBox.Size = new System.Drawing.Size(531, 184);
            this.logBox.TabIndex = 0;
            this.logBox.SelectedIndexChanged += new System.EventHandler(this.logBox_SelectedIndexChanged);
            // 
            // wizardPage7
            // 
            this.wizardPage7.AllowCancel = false;
            this.wizardPage7.Controls.Add(this.linkLabel2);
            this.wizardPage7.Controls.Add(this.linkLabel1);
            this.wizardPage7.Controls.Add(this.label8);
            this.wizardPage7.IsFinishPage = true;
            this.wizardPage7.Name = "wizardPage7";
            this.wizardPage7.Size = new System.Drawing.Size(564, 230);
            this.wizardPage7.TabIndex = 6;
            this.wizardPage7.Text = "Installation successful";
            // 
            // linkLabel2
            // 
            this.linkLabel2.AutoSize = true;
            this.linkLabel2.Location = new System.Drawing.Point(7, 106);
            this.linkLabel2.Name = "linkLabel2";
            this.linkLabel2.Size = new System.Drawing.Size(262, 15);
            this.linkLabel2.TabIndex = 2;
            this.linkLabel2.TabStop = true;
            this.linkLabel2.Text = "See the full list of LCPD First Response keys here!";
            this.linkLabel2.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabel2_LinkClicked);
            // 
            // linkLabel1
            // 
            this.linkLabel1.AutoSize = true;
            this.linkLabel1.Location = new System.Drawing.Point(7, 80);
            this.linkLabel1.Name = "linkLabel1";
            this.linkLabel1.Size = new System.Drawing.Size(299, 15);
            this.linkLabel1.TabIndex = 1;
            this.linkLabel1.TabStop = true;
            this.linkLabel1.Text = "Need help? Get help on the LCPD First Response forum!";
            this.linkLabel1.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabel1_LinkClicked);
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(4, 4);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(363, 45);
            this.label8.TabIndex = 0;
            this.label8.Text = "Thank you for installing LCPD First Response.\r\n\r\nTo start LCPD First Response, lo" +
                "ad GTA IV and press ALT-P in game.";
            // 
            // wizardPage8
            // 
            this.wizardPage8.AllowCancel = false;
            this.wizardPage8.Controls.Add(this.label10);
            this.wizardPage8.Controls.Add(this.errorLog);
            this.wizardPage8.Controls.Add(this.label9);
            this.wizardPage8.IsFinishPage = true;
            this.wizardPage8.Name = "wizardPage8";
            this.wizardPage8.ShowCancel = false;
            this.wizardPage8.Size = new System.Drawing.Size(564, 230);
            this.wizardPage8.TabIndex = 7;
            this.wizardPage8.Text = "Installation failed";
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Location = new System.Drawing.Point(3, 198);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(454, 15);
            this.label10.TabIndex = 2;
            this.label10.Text = "Please post this on modsite.example to recieve support and to help us fix a potential " +
                "bug.";
            // 
            // errorLog
            // 
            this.errorLog.Location = new System.Drawing.Point(6, 39);
            this.errorLog.Multiline = true;
            this.errorLog.Name = "errorLog";
            this.errorLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.errorLog.Size = new System.Drawing.Size(529, 147);
            this.errorLog.TabIndex = 1;
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new System.Drawing.Point(3, 10);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(99, 15);
            this.label9.TabIndex = 0;
            this.label9.Text = "An error occured:";
            // 
            // wizardPage9
            // 
            this.wizardPage9.AllowCancel = false;
            this.wizardPage9.Controls.Add(this.loadText);
            this.wizardPage9.Controls.Add(this.progressBar2);
            this.wizardPage9.IsFinishPage = true;
            this.wizardPage9.Name = "wizardPage9";
            this.wizardPage9.Size = new System.Drawing.Size(564, 230);
            this.wizardPage9.TabIndex = 8;
            this.wizardPage9.Text = "Loading...";
            // 
            // loadText
            // 
            this.loadText.Location = new System.Drawing.Point(122, 125);
            this.loadText.Name = "loadText";
            this.loadText.Size = new System.Drawing.Size(316, 18);
            this.loadText.TabIndex = 1;
            this.loadText.Text = "Please wait...";
            this.loadText.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // progressBar2
            // 
            this.progressBar2.Location = new System.Drawing.Point(122, 95);
            this.progressBar2.Name = "progressBar2";
            this.progressBar2.Size = new System.Drawing.Size(316, 23);
            this.progressBar2.TabIndex = 0;
            // 
            // folderChooser
            // 
            this.folderChooser.Description = "Choose your GTA IV directory";
            this.folderChooser.HelpRequest += new System.EventHandler(this.folderChooser_HelpRequest);
            // 
            // timer1
            // 
            this.timer1.Enabled = true;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // Interface
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(611, 382);
            this.Controls.Add(this.wizardUI);
            this.MaximizeBox = false;
            this.MaximumSize = new System.Drawing.Size(627, 420);
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(627, 420);
            this.Name = "Interface";
            this.ShowIcon = false;
            this.Load += new System.EventHandler(this.Interface_Load);
            ((System.ComponentModel.ISupportInitialize)(this.wizardUI)).EndInit();
            this.wizardPage12.ResumeLayout(false);
            this.wizardPage12.PerformLayout();
            this.wizardPage1.ResumeLayout(false);
            this.wizardPage14.ResumeLayout(false);
            this.wizardPage14.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox6)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).EndInit();
            this.wizardPage11.ResumeLayout(false);
            this.wizardPage11.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.wizardPage2.ResumeLayout(false);
            this.wizardPage2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.adIcon)).EndInit();
            this.wizardPage3.ResumeLayout(false);
            this.wizardPage3.PerformLayout();
            this.wizardPage10.ResumeLayout(false);
            this.wizardPage10.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.wizardPage5.ResumeLayout(false);
            this.wizardPage5.PerformLayout();
            this.wizardPage4.ResumeLayout(false);
            this.wizardPage4.PerformLayout();
            this.wizardPage6.ResumeLayout(false);
            this.wizardPage7.ResumeLayout(false);
            this.wizardPage7.PerformLayout();
            this.wizardPage8.ResumeLayout(false);
            this.wizardPage8.PerformLayout();
            this.wizardPage9.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private AeroWizard.WizardControl wizardUI;
        private AeroWizard.WizardPage wizardPage1;
        private System.Windows.Forms.Label label1;
        private AeroWizard.WizardPage wizardPage2;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.TextBox destFolder;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.FolderBrowserDialog folderChooser;
        private AeroWizard.WizardPage wizardPage3;
        private System.Windows.Forms.CheckBox checkBox4;
        private System.Windows.Forms.CheckBox checkBox3;
        private System.Windows.Forms.CheckBox checkBox2;
        private System.Windows.Forms.CheckBox checkBox1;
        private System.Windows.Forms.Label label4;
        private AeroWizard.WizardPage wizardPage4;
        private System.Windows.Forms.TextBox textBox1;
        private AeroWizard.WizardPage wizardPage5;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.MaskedTextBox sylaliaPass;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.TextBox sylaliaUser;
        private System.Windows.Forms.Label label6;
        private AeroWizard.WizardPage wizardPage6;
        private System.Windows.Forms.ProgressBar progressBar1;
        private System.Windows.Forms.ListBox logBox;
        private AeroWizard.WizardPage wizardPage7;
        private System.Windows.Forms.LinkLabel linkLabel1;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.LinkLabel linkLabel2;
        private System.Windows.Forms.Button button2;
        private System.Windows.Forms.CheckBox checkBox5;
        private AeroWizard.WizardPage wizardPage8;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.TextBox errorLog;
        private System.Windows.Forms.Label label9;
        private AeroWizard.WizardPage wizardPage9;
        private System.Windows.Forms.Label loadText;
        private System.Windows.Forms.ProgressBar progressBar2;
        private System.Windows.Forms.Label loginText;
        private System.Windows.Forms.ProgressBar loginBar;
        private System.Windows.Forms.Label label11;
        private AeroWizard.WizardPage wizardPage10;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.CheckBox checkBox7;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.CheckBox checkBox6;
        private AeroWizard.WizardPage wizardPage11;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.Label label15;
        private System.Windows.Forms.Label label16;
        private System.Windows.Forms.Label adLabel;
        private System.Windows.Forms.PictureBox adIcon;
        private System.Windows.Forms.Label label17;
        private AeroWizard.WizardPage wizardPage12;
        private System.Windows.Forms.TextBox authVerified;
        private System.Windows.Forms.TextBox authBetaEnd;
        private System.Windows.Forms.TextBox authIP;
        private System.Windows.Forms.TextBox authUsername;
        private System.Windows.Forms.Label label22;
        private System.Windows.Forms.Label label21;
        private System.Windows.Forms.Label label20;
        private System.Windows.Forms.Label label19;
        private System.Windows.Forms.Label label18;
        private System.Windows.Forms.Timer timer1;
        private AeroWizard.WizardPage wizardPage14;
        private System.Windows.Forms.Label label24;
        private System.Windows.Forms.Label label23;
        private System.Windows.Forms.Label label25;
        private System.Windows.Forms.PictureBox pictureBox4;
        private System.Windows.Forms.PictureBox pictureBox3;
        private System.Windows.Forms.PictureBox pictureBox5;
        private System.Windows.Forms.Label label26;
        private System.Windows.Forms.Label label27;
        internal System.Windows.Forms.ComboBox language;
        private System.Windows.Forms.PictureBox pictureBox6;
        private System.Windows.Forms.Label label28;
        private System.Windows.Forms.Label label29;
    }
}
