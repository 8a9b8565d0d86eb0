/*
 * Turns script-host ped and vehicle objects into APed and AVehicle by reading their non-public
 * integer Handle through reflection.
 */
using System;
using System.Reflection;

namespace AdvancedHookManaged
{
    public class TypeConverter
    {
        /// <summary>
        /// Loaded once when the class is first used; a load failure surfaces as
        /// TypeInitializationException.
        /// </summary>
        private static Assembly assembly = Assembly.LoadFrom("ScriptHookDotNet.asi");

        private static object GetTypeProperty(string type, string property, object instance)
        {
            // Only a non-public instance property matches; an absent type or property throws
            // NullReferenceException.
            return assembly.GetType(type).GetProperty(property, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(instance, null);
        }

        public static APed ConvertToAPed(object ped)
        {
            string property = "Handle";
            string type     = "GTA.Ped";

            return new APed(Convert.ToInt32(GetTypeProperty(type, property, ped)));
        }

        public static AVehicle ConvertToAVehicle(object vehicle)
        {
            /* We want to convert it to a AVehicle now - GTA => AdvancedHookManaged */
            string property = "Handle";
            string type     = "GTA.Vehicle";

            return new AVehicle(Convert.ToInt32(GetTypeProperty(type, property, vehicle)));
        }
    }
}
