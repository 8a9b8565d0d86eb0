/*
 * Wraps an integer vehicle handle and hands out wheel and light objects bound to this vehicle for
 * a chosen identifier.
 */
using AdvancedHook;

namespace AdvancedHookManaged
{
    public class AVehicle
    {
        private int pHandle;

        public AVehicle(int handle)
        {
            pHandle = handle;
        }

        public int Get()
        {
            return pHandle;
        }

        /// <summary>
        /// Each call returns a new object; no instances are cached.
        /// </summary>
        public AWheel Wheel(eVehicleWheel wheel)
        {
            return new AWheel(this, wheel);
        }

        public AIndicatorLight IndicatorLight(eVehicleLight light)
        {
            return new AIndicatorLight(this, light);
        }

        public ALight Light(eVehicleLight light)
        {
            return new ALight(this, light);
        }
    }
}
