''' <summary>
''' Constants of the Platinum Pro tables.
''' </summary>
Public Module modConsts

    ''' <summary>
    ''' Slot of each curtain in the hot key curtain arrays (VentTarget, VentPosition, StepNo) of
    ''' HK_CurtainsBase and HK_CurtainsStandard: four curtains, four tunnel curtains, three attic
    ''' curtains.
    ''' </summary>
    Public Enum CurtainsDevices
        Curtain_1
        Curtain_2
        Curtain_3
        Curtain_4
        Tunnel_Curtain_1
        Tunnel_Curtain_2
        Tunnel_Curtain_3
        Tunnel_Curtain_4
        Attic_Curtain_1
        Attic_Curtain_2
        Attic_Curtain_3
    End Enum

    ''' <summary>
    ''' The same slots in HK_CurtainsNew: four curtains, six tunnel curtains, four attic curtains.
    ''' </summary>
    Public Enum CurtainsDevicesNew
        Curtain_1
        Curtain_2
        Curtain_3
        Curtain_4
        Tunnel_Curtain_1
        Tunnel_Curtain_2
        Tunnel_Curtain_3
        Tunnel_Curtain_4
        Tunnel_Curtain_5
        Tunnel_Curtain_6
        Attic_Curtain_1
        Attic_Curtain_2
        Attic_Curtain_3
        Attic_Curtain_4
    End Enum

End Module
