/*
 * Holds the installer's shared state and helpers: static references to the main form and the debug
 * form, log formatting, parsing of language names, sign-in requests and extraction of resources.
 * interfaceRef and debugRef must be set before anything uses them; debugLog dereferences debugRef
 * directly, so it throws if debugRef is not set.
 */
using System;
using System.IO;
using System.Net;
using System.Reflection;

namespace VelsaVan.UI
{
    static class Stuff
    {
        public static Interface interfaceRef;
        public static DebugForm debugRef;

        public static void debugLog(string text)
        {
            debugLog(text, "General");
        }

        public static void debugLog(string text, string category)
        {
            // Each entry reads "[long time] [category] text"; the one-argument overload uses the
            // category General.
            debugRef.log("[" + DateTime.Now.ToLongTimeString() + "] [" + category + "] " + text);
        }

        /// <summary>
        /// The culture code in a language box item, e.g. "de-DE" for "German (de-DE)"; "English" has none.
        /// </summary>
        public static string GetLang(string name)
        {
            int i = name.LastIndexOf('(');
            // Takes the text after the last "(" and strips any trailing ")"; a name with no "("
            // gives "en-US".
            return i < 0 ? "en-US" : name.Substring(i + 1).TrimEnd(')');
        }

        public static string BooleanToOptions(bool value, string falseText, string trueText)
        {
            return value ? trueText : falseText;
        }

        public static string verifyAuthentication(string user, string pass)
        {
            return authRequest("verify.php", user, pass);
        }

        public static string verifyTester(string user, string pass)
        {
            return authRequest("tester.php", user, pass);
        }

        /// <summary>
        /// Asks the sign-in service; it answers "SUCCESS" or another word. A failed request answers its error.
        /// </summary>
        static string authRequest(string page, string user, string pass)
        {
            try
            {
                using (WebClient wc = new WebClient())
                    return wc.DownloadString("http://auth.policemod.example/auth/" + page + "?username=" + Uri.EscapeDataString(user) + "&password=" + Uri.EscapeDataString(pass)).Trim();
            }
            catch (Exception e)
            {
                // Every failure comes back as ordinary text, so callers treat it like any other
                // answer that is not "SUCCESS".
                return e.Message;
            }
        }

        public static void ExtractResourceToPath(string name, string path)
        {
            Stream s = Assembly.GetExecutingAssembly().GetManifestResourceStream(name);
            // GetManifestResourceStream gives null for an unknown name; the exception here names
            // the resource and is thrown before any file is created.
            if (s == null) throw new FileNotFoundException("No embedded resource: " + name);
            using (s)
            using (FileStream f = File.Create(path))
                s.CopyTo(f);
        }
    }
}
