// Stand-in for what Windows holds: lays down the .NET 4 Full and VC++ 2010 registry values, xlive.dll (this file, version 3.5) and the game's install folder.
using System;
using System.Diagnostics;
using System.IO;
using Microsoft.Win32;

namespace WindowsSetup
{
    public static class Program
    {
        /// <summary>Usage: WindowsSetup.exe GAMEFOLDER (run with MONO_IOMAP=all).</summary>
        public static void Main(string[] args)
        {
            string game = Path.GetFullPath(args[0]);
            Registry.LocalMachine.CreateSubKey("SOFTWARE\\Microsoft\\NET Framework Setup\\NDP\\v4\\Full").SetValue("Install", 1);
            Registry.LocalMachine.CreateSubKey("SOFTWARE\\Microsoft\\VisualStudio\\10.0\\VC\\VCRedist\\x86").SetValue("Installed", 1);
            Registry.LocalMachine.CreateSubKey("SOFTWARE\\Rockstar Games\\Grand Theft Auto IV").SetValue("InstallFolder", game);
            File.Copy(typeof(Program).Assembly.Location, Environment.SystemDirectory + "\\xlive.dll", true);
            Directory.CreateDirectory(Path.Combine(game, "Scripts"));
            if (!Directory.Exists(Path.Combine(game, "scripts")))
                Process.Start("ln", "-s Scripts \"" + Path.Combine(game, "scripts") + "\"").WaitForExit();
            Console.WriteLine("Laid down the system values; game folder: " + game);
        }
    }
}
