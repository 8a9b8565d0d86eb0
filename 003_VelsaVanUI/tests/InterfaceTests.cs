/*
 * Drives the installer's Interface form through its wizard as a user would, then checks pages,
 * labels, dialog texts and installed files. The static constructor runs once: it moves the
 * registry under the temp folder, starts the WebServices program on a free loopback port with the
 * account cop:secret, and points http_proxy at it so sign-in requests reach it. Each test gets its
 * own folder named by a GUID, runs WindowsSetup.Program on it and opens a new Interface, which
 * Dispose closes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using AeroWizard;
using Microsoft.Win32;
using VelsaVan.UI;
using Xunit;

public class InterfaceTests : IDisposable
{
    static readonly string root = Path.Combine(Path.GetTempPath(), "velsavan-tests");
    const BindingFlags Hidden = BindingFlags.NonPublic | BindingFlags.Instance;
    readonly string game = Path.Combine(root, Guid.NewGuid().ToString());
    readonly Interface ui;
    readonly WizardControl wiz;

    static InterfaceTests()
    {
        Directory.CreateDirectory(root);
        // Mono keeps its registry in files under this path, so tests that change
        // Registry.LocalMachine edit those files and leave the machine's registry alone.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(root, "registry"));
        // Binding to port 0 lets the system choose a free port; the listener is stopped so that
        // the web service can bind the same port.
        var free = new TcpListener(IPAddress.Loopback, 0);
        free.Start();
        string port = ((IPEndPoint)free.LocalEndpoint).Port.ToString();
        free.Stop();
        // A background thread does not keep the test process alive after the tests finish.
        new Thread(() => WebServices.Program.Main(new[] { "--port", port, "--account", "cop:secret" })) { IsBackground = true }.Start();
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" + port);
    }

    public InterfaceTests()
    {
        WindowsSetup.Program.Main(new[] { game });
        ui = new Interface();
        // Button.PerformClick does nothing unless the button and its parents are visible and
        // enabled, so the form must be shown before the tests click anything.
        ui.Show();
        wiz = (WizardControl)C("wizardUI");
    }

    public void Dispose()
    {
        ui.Dispose();
    }

    Control C(string name)
    {
        // Searches every nested control and takes the first match; an unknown name throws
        // IndexOutOfRangeException.
        return ui.Controls.Find(name, true)[0];
    }

    void Click(string button)
    {
        // Finds a wizard button by its current caption; the Next button reads "Finish" on a finish
        // page, so Click("Finish") presses that same button.
        wiz.Controls.OfType<Button>().First(b => b.Text == button).PerformClick();
    }

    void Next()
    {
        Click("Next");
    }

    void GoTo(string page)
    {
        // Presses Next at most 12 times, stopping early at the wanted page or at a finish page, so
        // a page that cannot be reached fails the assertion instead of looping.
        for (int i = 0; i < 12 && wiz.SelectedPage.Name != page && !wiz.SelectedPage.IsFinishPage; i++) Next();
        Assert.Equal(page, wiz.SelectedPage.Name);
    }

    /// <summary>Runs act, pressing the default button of every dialog it opens; gives the dialogs' texts.</summary>
    List<string> Answer(Action act)
    {
        var texts = new List<string>();
        var timer = new System.Windows.Forms.Timer { Interval = 200 };
        // A Forms timer ticks on the UI thread even while a modal dialog runs its own message
        // loop, so every 200 ms it can see the dialogs that act opened.
        timer.Tick += (s, e) =>
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != ui && f.Visible).ToList())
            {
                // Records the private msgbox_text field when the dialog type has one, and the
                // window title otherwise.
                texts.Add((string)f.GetType().GetField("msgbox_text", Hidden)?.GetValue(f) ?? f.Text);
                if (f.AcceptButton != null) f.AcceptButton.PerformClick(); else f.Close();
            }
        };
        timer.Start();
        act();
        // Dialogs that open after act returns are no longer answered.
        timer.Dispose();
        return texts;
    }

    [Fact]
    public void StartSkipsFirstPageAndWelcomes()
    {
        Assert.Equal("wizardPage1", wiz.SelectedPage.Name);
        Assert.Contains("LCPD First Response 0.95 RC2-R2", C("label1").Text);
    }

    [Fact]
    public void SystemCheckPasses()
    {
        GoTo("wizardPage14");
        Assert.StartsWith("Everything's OK!", C("label25").Text);
        Assert.True(wiz.SelectedPage.AllowNext);
    }

    [Fact]
    public void SystemCheckFailsWithoutVisualCpp()
    {
        // With this value gone, the system check page reports failure and Next stays disabled.
        Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\VisualStudio\\10.0\\VC\\VCRedist\\x86", true).DeleteValue("Installed");
        GoTo("wizardPage14");
        Assert.StartsWith("Please exit the installer", C("label25").Text);
        Assert.False(wiz.SelectedPage.AllowNext);
    }

    [Fact]
    public void FolderDetectedBrowsedAndEmptyRefused()
    {
        Directory.CreateDirectory(Path.Combine(game, "Scripts", "LCPDFR"));
        // An existing GUID file makes the wizard detect this folder and reuse that GUID.
        File.WriteAllText(Path.Combine(game, "Scripts", "LCPDFR", "GUID"), "0f8fad5b-d9cb-469f-a165-70867728950e");
        GoTo("wizardPage2");
        Assert.Equal(game, C("destFolder").Text);
        Assert.Equal("0f8fad5b-d9cb-469f-a165-70867728950e", ui.guid);

        ((FolderBrowserDialog)typeof(Interface).GetField("folderChooser", Hidden).GetValue(ui)).SelectedPath = root;
        Answer(() => ((Button)C("button1")).PerformClick());
        Assert.Equal(root, C("destFolder").Text);

        C("destFolder").Text = "";
        Assert.Contains("Please set this to your GTA IV installation folder!", Answer(Next));
        Assert.Equal("wizardPage2", wiz.SelectedPage.Name);
    }

    [Fact]
    public void ComponentsListedAndSelectionCommitted()
    {
        GoTo("wizardPage3");
        Assert.Equal(new[] { "LCPD First Response", "AdvancedHook" }, C("wizardPage3").Controls.OfType<CheckBox>().Where(b => b.Visible).Select(b => b.Text));
        Next();
        Assert.Equal("wizardPage10", wiz.SelectedPage.Name);

        Click("Back");
        Click("Back");
        // A folder that does not exist makes FirstResponseComponent.onSelect return false, which
        // produces the error dialog and keeps the wizard on wizardPage3.
        C("destFolder").Text = Path.Combine(root, "missing");
        Next();
        Assert.Equal(new[] { "Error: Generic exception with component: LCPD First Response" }, Answer(Next));
        Assert.Equal("wizardPage3", wiz.SelectedPage.Name);
    }

    [Fact]
    public void HardcoreAndCalloutsChosen()
    {
        GoTo("wizardPage10");
        ((CheckBox)C("checkBox6")).Checked = true;
        ((CheckBox)C("checkBox7")).Checked = true;
        Next();
        Assert.True(ui.hardcore);
        Assert.False(ui.callouts);
    }

    [Fact]
    public void AccountLinkSkippedRefusedAndLinked()
    {
        GoTo("wizardPage5");
        // With empty credentials, Next skips linking an account and goes straight to the summary
        // page.
        Next();
        Assert.Equal("wizardPage4", wiz.SelectedPage.Name);
        Assert.False(ui.isLoggedin);

        Click("Back");
        C("sylaliaUser").Text = "cop";
        C("sylaliaPass").Text = "wrong";
        Assert.Equal(new[] { "Invalid username or password." }, Answer(Next));
        Assert.Equal("wizardPage5", wiz.SelectedPage.Name);

        C("sylaliaPass").Text = "secret";
        Next();
        Assert.True(ui.isLoggedin);
        Assert.Contains("Link username: cop", C("textBox1").Text);
    }

    [Fact]
    public void SummaryNamesTheChoices()
    {
        GoTo("wizardPage4");
        string summary = C("textBox1").Text;
        // The defaults are en-US, no linked account, hardcore off and callouts on.
        foreach (string line in new[] { "Destination: " + game, "Language: en-US", "Installation GUID: " + ui.guid, "- LCPD First Response", "- AdvancedHook", "Will link modsite.example account: No", "Hardcore Enabled: No", "Callouts Enabled: Yes" })
            Assert.Contains(line, summary);
    }

    [Fact]
    public void InstallWritesTheModAndFinishCloses()
    {
        GoTo("wizardPage5");
        C("sylaliaUser").Text = "cop";
        C("sylaliaPass").Text = "secret";
        GoTo("wizardPage7");
        string scripts = Path.Combine(game, "Scripts");
        foreach (string file in new[] { "FirstResponse.net.dll", "AdvancedHookManaged.dll", "AdvancedHook.dll", "LCPDFR/Audio/MP.wav" })
            Assert.True(File.Exists(Path.Combine(scripts, file)), file);
        Assert.Equal(ui.guid, File.ReadAllText(Path.Combine(scripts, "LCPDFR", "GUID")));
        Assert.Equal("0.95 RC2-R2", File.ReadAllText(Path.Combine(scripts, "LCPDFR", "InstalledVersion.txt")));
        string[] ini = File.ReadAllLines(Path.Combine(scripts, "FirstResponse.ini"));
        // The lines written by setIni must all be present, and Duty|Toggle=Alt+P shows that lines
        // it does not touch survive.
        Assert.Subset(new HashSet<string>(ini), new HashSet<string> { "HARDCORE=False", "CALLOUTS=True", "USERNAME=cop", "PASSWORD=secret", "ENABLED=True", "Duty|Toggle=Alt+P" });

        Click("Finish");
        Assert.True(ui.IsDisposed);
    }

    [Fact]
    public void FailingComponentShowsErrorPage()
    {
        string broken = Path.Combine(root, "broken");
        Directory.CreateDirectory(broken);
        // A file named Scripts makes Directory.CreateDirectory in beginComponent throw, which
        // leads to the error page naming the component's internalName.
        File.WriteAllText(Path.Combine(broken, "Scripts"), "");
        GoTo("wizardPage2");
        C("destFolder").Text = broken;
        GoTo("wizardPage8");
        Assert.StartsWith("Installation component 'FirstResponse' error'd!", C("errorLog").Text);
    }

    [Fact]
    public void CancelClosesLanguageBoxAndLinksAnswer()
    {
        Assert.Equal(new[] { "This is a fast-track release. Translations will follow in a future version." },
            Answer(() => typeof(Control).GetMethod("OnClick", Hidden).Invoke(C("language"), new object[] { EventArgs.Empty })));
        foreach (string name in new[] { "linkLabel1", "linkLabel2" })
        {
            var link = (LinkLabel)C(name);
            // Each link handler is expected to call Process.Start and to throw from there;
            // reflection wraps that exception, and its stack trace must show the call inside that
            // link's handler.
            var opened = Assert.Throws<TargetInvocationException>(() => typeof(LinkLabel).GetMethod("OnLinkClicked", Hidden).Invoke(link, new object[] { new LinkLabelLinkClickedEventArgs(link.Links[0]) }));
            string trace = opened.InnerException.StackTrace;
            Assert.Matches("Process.Start .*\\n.*" + name + "_LinkClicked", trace);
        }

        Click("Cancel");
        Assert.True(ui.IsDisposed);
    }
}
