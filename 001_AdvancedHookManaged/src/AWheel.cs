/*
 * Pairs a vehicle with a wheel identifier; built by AVehicle.Wheel through the internal
 * constructor.
 */
using AdvancedHook;

namespace AdvancedHookManaged
{
    public class AWheel
    {
        private eVehicleWheel pVehicleWheel;
        private AVehicle vehicle;

        internal AWheel(AVehicle veh, eVehicleWheel wheel)
        {
            vehicle = veh;
            pVehicleWheel = wheel;
        }
    }
}
