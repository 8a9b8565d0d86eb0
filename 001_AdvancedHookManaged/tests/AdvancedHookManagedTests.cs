/*
 * Tests the AdvancedHookManaged wrappers: converting a game ped or vehicle keeps its Id as the
 * handle, AGame.PrintText reaches the host log tagged as help, and the medic task reaches both
 * paramedics. xUnit builds a new instance for each test, so each test gets a fresh host, ambulance
 * and pair of medics.
 */
using AdvancedHookManaged;
using GTA;
using Xunit;

public class AdvancedHookManagedTests
{
    /// <summary>
    /// Declared first so that it exists before the vehicle and peds below are created, because
    /// field initializers run in declaration order.
    /// </summary>
    readonly Host host = new Host(".");
    readonly Vehicle ambulance = World.CreateVehicle("AMBULANCE", new Vector3(0, 0, 0));
    readonly Ped medic = World.CreatePed("M_Y_PMEDIC", new Vector3(1, 0, 0));
    readonly Ped medic2 = World.CreatePed("M_Y_PMEDIC", new Vector3(2, 0, 0));

    [Fact]
    public void ConvertsGamePedAndVehicleToWrappersWithTheirHandles()
    {
        Assert.Equal(medic.Id, TypeConverter.ConvertToAPed(medic).Get());
        Assert.Equal(ambulance.Id, TypeConverter.ConvertToAVehicle(ambulance).Get());
    }

    [Fact]
    public void PrintTextShowsHelpText()
    {
        AGame.PrintText("Medical assistance en-route");
        Assert.Contains("[help] Medical assistance en-route", host.Log);
    }

    [Fact]
    public void MedicTaskSetsBothParamedicsToTreatFromTheAmbulance()
    {
        new APed(medic.Id).TaskMedicTreatInjuredPed(new APed(medic2.Id), new AVehicle(ambulance.Id));
        Assert.Contains("TreatInjured " + ambulance, medic.Task.Given);
        Assert.Contains("TreatInjured " + ambulance, medic2.Task.Given);
    }
}
