namespace AdvancedHookManaged
{
    /// <summary>
    /// Refers to a character only by its handle, stored unchecked.
    /// </summary>
    public class Ped
    {
        private int pHandle;

        public Ped(int handle)
        {
            pHandle = handle;
        }

        public int Get()
        {
            return pHandle;
        }
    }
}
