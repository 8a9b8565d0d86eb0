/*
 * Defines the parts the installer can install and how each goes under the destination's Scripts
 * folder, with the destination and the wizard's choices read from Stuff.interfaceRef.
 * beginComponent copies embedded resources out of the installer assembly. endComponent then
 * finishes the part; for the mod it edits the ini that beginComponent extracted, so it must run
 * second. onSelect tells whether the part may be chosen.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace VelsaVan.UI
{
    /// <summary>
    /// A part that the installer can install. wizardPage3 finds every implementation by reflection.
    /// </summary>
    interface Component
    {
        string visibleName { get; }
        string internalName { get; }
        bool readOnly { get; }
        bool defaultChecked { get; }
        bool beginComponent();
        bool endComponent();
        bool onSelect(List<Component> list);
    }

    /// <summary>
    /// The mod: its script, settings and sounds, the installation GUID and the wizard's choices.
    /// </summary>
    class FirstResponseComponent : Component
    {
        public string visibleName { get { return "LCPD First Response"; } }
        public string internalName { get { return "FirstResponse"; } }
        public bool readOnly { get { return true; } }
        public bool defaultChecked { get { return true; } }

        /// <summary>
        /// Built from the current destination on every use, so a folder changed in the wizard later
        /// is still used.
        /// </summary>
        string scripts { get { return Stuff.interfaceRef.destination + "\\Scripts\\"; } }

        public bool beginComponent()
        {
            // One call creates Scripts, LCPDFR and Audio together, and it does nothing for folders
            // that already exist.
            Directory.CreateDirectory(scripts + "LCPDFR\\Audio");
            Stuff.ExtractResourceToPath("FirstResponse.net.dll", scripts + "FirstResponse.net.dll");
            Stuff.ExtractResourceToPath("FirstResponse.ini", scripts + "FirstResponse.ini");
            // Every manifest resource whose name starts with "Audio." goes into Audio with those
            // six characters cut off, so "Audio.MP.wav" is saved as MP.wav.
            foreach (string wav in Assembly.GetExecutingAssembly().GetManifestResourceNames().Where(n => n.StartsWith("Audio.")))
                Stuff.ExtractResourceToPath(wav, scripts + "LCPDFR\\Audio\\" + wav.Substring(6));
            return true;
        }

        public bool endComponent()
        {
            Interface ui = Stuff.interfaceRef;
            File.WriteAllText(scripts + "LCPDFR\\GUID", ui.guid);
            // Reads the ini that beginComponent extracted; File.ReadAllLines throws if it is not
            // there.
            List<string> ini = File.ReadAllLines(scripts + "FirstResponse.ini").ToList();
            setIni(ini, "OTHER", "HARDCORE", Stuff.BooleanToOptions(ui.hardcore, "False", "True"));
            setIni(ini, "OTHER", "CALLOUTS", Stuff.BooleanToOptions(ui.callouts, "False", "True"));
            // Without a sign-in, the USERNAME and PASSWORD lines stay as they were and only
            // ENABLED is set to False.
            if (ui.isLoggedin)
            {
                setIni(ini, "SERVICES", "USERNAME", ui.sylaliaU);
                setIni(ini, "SERVICES", "PASSWORD", ui.sylaliaP);
            }
            setIni(ini, "SERVICES", "ENABLED", Stuff.BooleanToOptions(ui.isLoggedin, "False", "True"));
            File.WriteAllLines(scripts + "FirstResponse.ini", ini);
            return true;
        }

        /// <summary>
        /// Sets KEY=value in [SECTION], adding the key or the section where it is missing.
        /// </summary>
        static void setIni(List<string> ini, string section, string key, string value)
        {
            // The header matches in any case and with surrounding spaces; a missing section is
            // appended, and s then points at the new header.
            int s = ini.FindIndex(l => l.Trim().Equals("[" + section + "]", StringComparison.OrdinalIgnoreCase));
            if (s < 0)
            {
                ini.Add("[" + section + "]");
                s = ini.Count - 1;
            }
            int end = ini.FindIndex(s + 1, l => l.TrimStart().StartsWith("["));
            if (end < 0) end = ini.Count;
            int k = ini.FindIndex(s + 1, end - s - 1, l => l.Split('=')[0].Trim().Equals(key, StringComparison.OrdinalIgnoreCase));
            // A new key goes just before the next header, so it stays inside its section; a found
            // line is rewritten whole.
            if (k < 0) ini.Insert(end, key + "=" + value);
            else ini[k] = key + "=" + value;
        }

        /// <summary>
        /// The mod goes into the game's folder, so that folder must exist.
        /// </summary>
        public bool onSelect(List<Component> list)
        {
            return Directory.Exists(Stuff.interfaceRef.destination);
        }
    }

    /// <summary>
    /// AdvancedHook: the managed library that the mod calls and the hook under it.
    /// </summary>
    class AdvancedHookComponent : Component
    {
        public string visibleName { get { return "AdvancedHook"; } }
        public string internalName { get { return "AdvancedHook"; } }
        public bool readOnly { get { return true; } }
        public bool defaultChecked { get { return true; } }

        public bool beginComponent()
        {
            string scripts = Stuff.interfaceRef.destination + "\\Scripts\\";
            Directory.CreateDirectory(scripts);
            Stuff.ExtractResourceToPath("AdvancedHookManaged.dll", scripts + "AdvancedHookManaged.dll");
            Stuff.ExtractResourceToPath("AdvancedHook.dll", scripts + "AdvancedHook.dll");
            return true;
        }

        public bool endComponent()
        {
            return true;
        }

        public bool onSelect(List<Component> list)
        {
            return true;
        }
    }
}
