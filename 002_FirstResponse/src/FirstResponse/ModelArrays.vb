Imports GTA

Namespace FirstResponse
''' <summary>
''' The police ped and vehicle models: cops can be chosen on duty, normalcops speak with their own
''' police voice, and the cop cars are those of GTA IV and of TBOGT.
''' </summary>
Public Module ModelArrays
    Public cops As Model() = {"M_Y_COP", "M_Y_COP_TRAFFIC", "M_M_FatCop_01", "M_Y_STROOPER", "M_Y_SWAT", "M_M_FBI", "M_Y_NHELIPILOT", "M_M_Armoured", "M_Y_Clubfit"}
    Public normalcops As Model() = {"M_Y_COP", "M_Y_COP_TRAFFIC", "M_M_FatCop_01", "M_Y_STROOPER"}
    Public copCars As Model() = {"POLICE", "POLICE2", "POLPATRIOT", "NOOSE"}
    Public copcarsTBOGT As Model() = {"POLICE", "POLICE2", "POLPATRIOT", "NOOSE"}
End Module
End Namespace
