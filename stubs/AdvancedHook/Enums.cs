// Stand-in for the native hook's light and wheel enums.
namespace AdvancedHook { public enum eVehicleLight {} public enum eVehicleWheel {} }
