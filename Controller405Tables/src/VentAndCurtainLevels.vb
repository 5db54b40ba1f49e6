' Builds localized column headers for the vent and curtain level table from each entry's VentType,
' and maps a header string back to a relay. Both lookups build their strings from Language keys at
' call time, so they follow the current language.
Imports DalnoMex.Utilities

Public Class VentAndCurtainLevels
    Inherits Global.Controller_403_Tables.VentAndCurtainLevels


    Protected Overrides Function GetGridColumnHeaderString(ByVal index As Integer) As String
        Static CurtainIndex As Integer = 1

        ' Returns an empty header when VentType matches none of the listed relays.
        GetGridColumnHeaderString = ""

        Select Case m_structVentAndCurtain(index).VentType
            Case modConsts.Relays.CURT1_Op
                GetGridColumnHeaderString = Language("PP_Curtain") & " 1 " & " (%)"
            Case modConsts.Relays.CURT2_Op
                GetGridColumnHeaderString = Language("PP_Curtain") & " 2 " & " (%)"
            Case modConsts.Relays.CURT3_Op
                GetGridColumnHeaderString = Language("PP_Curtain") & " 3 " & " (%)"
            Case modConsts.Relays.CURT4_OP
                GetGridColumnHeaderString = Language("PP_Curtain") & " 4 " & " (%)"
            Case modConsts.Relays.TUNNEL_OP
                GetGridColumnHeaderString = Language("RelayCode_TUNNEL") & " (%)"
            Case modConsts.Relays.ATTIC_OP
                GetGridColumnHeaderString = Language("Temp_Def_ATTIC") & " (%)"
            Case modConsts.Relays.INLET_OP
                GetGridColumnHeaderString = Language("PP_Curtain_setup_S5") & " (%)"
        End Select
    End Function

    Private Function GetDeviceFromString(ByVal DeviceTitle As String) As modConsts.Relays
        ' A Static local persists across calls and is shared by every instance, so the curtain
        ' number tried depends on earlier calls.
        Static m_curtainIndex As Integer = 1

        ' For an enum, Nothing is its zero value, which is returned when the title matches no
        ' case.
        GetDeviceFromString = Nothing

        Select Case DeviceTitle
            ' Only the header carrying the current m_curtainIndex matches this case; curtains with
            ' other numbers fall through.
            Case Language("PP_Curtain") & " " & m_curtainIndex.ToString & " (%)"
                GetDeviceFromString = modConsts.Relays.CURT1_Op + CShort(increase(m_curtainIndex))
            Case Language("RelayCode_TUNNEL") & " (%)"
                GetDeviceFromString = modConsts.Relays.TUNNEL_OP
            Case Language("Temp_Def_ATTIC") & " (%)"
                GetDeviceFromString = modConsts.Relays.ATTIC_OP
            Case Language("Vent") & " (%)"
                GetDeviceFromString = modConsts.Relays.INLET_OP
        End Select

    End Function

End Class
