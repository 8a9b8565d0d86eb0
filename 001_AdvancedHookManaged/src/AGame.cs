namespace AdvancedHookManaged
{
    /// <summary>
    /// Holds no members and exposes no state.
    /// </summary>
    public class AGame
    {
    }
}
