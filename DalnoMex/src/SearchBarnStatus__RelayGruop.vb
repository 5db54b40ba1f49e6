Public Enum SearchBarnStatus
    'order imporatant for select case done_ok + 1 back to search barn
    IDLE
    ''' <summary>
    ''' SEARCH_BARN_DONE_OK is 1. Code using done_ok + 1 depends on SEARCH_BARN_DONE_FAILED
    ''' staying directly after it, as 2.
    ''' </summary>
    SEARCH_BARN_DONE_OK
    SEARCH_BARN_DONE_FAILED
    SEARCH_BARN_DONE_NOT_SUPORTED
    SEARCH_BARN_VERSION

    SEARCH_ALL_DONE
    SEARCH_ALL_DONE_FAILED

    CHECKING_PASSWORD
    CHECK_PASSWORD

    READ_CONTROLLER_VERSION
    READING_CONTROLLER_VERSION

    '---------------- NETWORK ADMIN ---------------
    STOP_SCANNING
    COMMUNICATION_FAILURE
End Enum

Public Enum RelayGruop
    Feeders_And_Drinkers
    Stir_Fans
    Tunnel_And_Exh_Funs
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses; each group its own value,
    ' the aliases after them, so that its group check tells them apart.
    Circulation
    OpenNipples
    Lights
    Inlets
    HighSpeedFans
    VariableStirFans
    VariableSpeedFans
    WaterFeedAugerMixAir
    VariableFans
    WOD
    NestOpen
    ScaleClear
    Fans = Tunnel_And_Exh_Funs
    StirFans = Stir_Fans
    Fan = Fans
    Light = Lights
    Nest = NestOpen
    SpeedFan = VariableSpeedFans
    VariableSpeedFan = VariableSpeedFans
    WaterOnDemand = WOD
    Stir_Fan = StirFans
    Stir_Fan_Relay = StirFans
    Feeder_Drinker = Circulation
    Feed = WaterFeedAugerMixAir
    FeedLine = WaterFeedAugerMixAir
    JalberaDrive = VariableFans
End Enum

''' <summary>
''' Group_Exist is 0, so an unset status reads as existing.
''' </summary>
Public Enum RelayGroupExistingStatus
    Group_Exist
    Group_Not_Exist
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses; its group check gives
    ' DisableGroup when a device of the group is connected, so DisableGroup is the existing group.
    Exist = Group_Exist
    NotExist = Group_Not_Exist
    Installed = Group_Exist
    EnableGroup = Group_Not_Exist
    DisableGroup = Group_Exist
    Not_Configured = Group_Not_Exist
End Enum
