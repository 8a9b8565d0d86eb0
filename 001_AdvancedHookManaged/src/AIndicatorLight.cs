/*
 * Pairs a vehicle with a light identifier; built by AVehicle.IndicatorLight through the internal
 * constructor.
 */
using AdvancedHook;

namespace AdvancedHookManaged
{
    public class AIndicatorLight
    {
        private eVehicleLight pVehicleLight;
        private AVehicle vehicle;

        internal AIndicatorLight(AVehicle veh, eVehicleLight light)
        {
            vehicle = veh;
            pVehicleLight = light;
        }
    }
}
