namespace AdvancedHookManaged
{
    /// <summary>
    /// Game-wide calls into the native hook; exposes no state.
    /// </summary>
    public class AGame
    {
        public static void PrintText(string text)
        {
            AdvancedHook.Hook.PrintText(text);
        }
    }
}
