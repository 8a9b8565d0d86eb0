/*
 * Holds a vehicle and a light identifier, created through AVehicle.Light via the internal
 * constructor.
 */
using AdvancedHook;

namespace AdvancedHookManaged
{

    public class ALight
    {
        private eVehicleLight pVehicleLight;
        private AVehicle vehicle;

        internal ALight(AVehicle veh, eVehicleLight light)
        {
            vehicle = veh;
            pVehicleLight = light;
        }
    }
}
