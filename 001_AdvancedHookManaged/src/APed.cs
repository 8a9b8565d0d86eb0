/*
 * Wraps an integer ped handle for passing peds to the native hook.
 */
namespace AdvancedHookManaged
{
    public class APed
    {
        private int pHandle;

        public APed(int handle)
        {
            pHandle = handle;
        }

        public int Get()
        {
            return pHandle;
        }

        /// <summary>
        /// Null arguments throw here, before the native call.
        /// </summary>
        public void TaskMedicTreatInjuredPed(APed otherMedic, AVehicle ambulance)
        {
            AdvancedHook.Hook.TaskMedicTreatInjuredPed(pHandle, otherMedic.Get(), ambulance.Get());
        }
    }
}
