// Stand-in for the native hook's calls that AGame and APed make, acting on the game stand-in's world.
using GTA;

namespace AdvancedHook
{
    public static class Hook
    {
        public static void PrintText(string text)
        {
            Host.Current.Print("help", text);
        }

        public static void TaskMedicTreatInjuredPed(int medic, int otherMedic, int ambulance)
        {
            var host = Host.Current;
            var vehicle = (Vehicle)host.FindByHandle(ambulance);
            foreach (var ped in new[] { (Ped)host.FindByHandle(medic), (Ped)host.FindByHandle(otherMedic) })
                ped.Task.Given.Add("TreatInjured " + vehicle);
            host.Print("world", "ped#" + medic + " and ped#" + otherMedic + " treat the injured from " + vehicle);
        }
    }
}
