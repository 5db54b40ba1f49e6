' Copies zone-inlet settings edited in a grid into the vent-and-curtain-levels object that matches
' the controller memory version, and builds a display label for the second pressure fan. It also
' supplies two small helpers: one compares an element with the shared SearchedValue field, and one
' replaces a string list's contents in place. Callers must set SearchedValue before the comparison
' helper runs, because that is the only place it gets its target. Most settings are read by row
' name from the table grid, while the flags are read from the display grid's value column at the
' row the table grid gives for that name.
Imports System.Resources
Imports DalnoMex

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

#Region " PlatinumPro "

    ''' <summary>
    ''' Target value for FindValueIndexInArray; declared as Object, so its comparisons are late
    ''' bound.
    ''' </summary>
    Protected SearchedValue As Object

    ''' <summary>
    ''' Picks the target object by memory version: 1 to 16, 17, 18 to 23, and everything else.
    ''' Hysteresis passes through DiffToTransmit before it is stored, unlike the other fields.
    ''' </summary>
    Protected Sub UpdateZoneInletStruct(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Select m_intMemoryVersion
            Case 1 To 16
                With m_objSys_VentAndCurtainLevels
                    .m_structZoneInletSet.Compensation = Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.Compensation")
                    .m_structZoneInletSet.CompensationDelay = Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.CompensationDelay")
                    .m_structZoneInletSet.Hysteresis = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.Hysteresis"))
                    .m_structZoneInletSet.MaxCompnsationOpening = Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.maxCompnsationOpening")
                    .m_structZoneInletSet.IsByPosition = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "m_structZoneInletSet.IsByPosition"), eCol.value)
                    ' Only versions 1 to 10 carry the calibration step count, so versions 11 to 16
                    ' leave NumStepsToCalib untouched.
                    Select Case m_intMemoryVersion
                        Case 1 To 10
                            .m_structZoneInletSet.NumStepsToCalib = Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.numStepsToCalib")
                    End Select
                End With
            ' Version 17 writes the same five fields as the oldest layout but has no step count.
            Case 17
                With m_objSys_VentAndCurtainLevelsNew
                    .m_structZoneInletSet.Compensation = Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.Compensation")
                    .m_structZoneInletSet.CompensationDelay = Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.CompensationDelay")
                    .m_structZoneInletSet.Hysteresis = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.Hysteresis"))
                    .m_structZoneInletSet.MaxCompnsationOpening = Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.maxCompnsationOpening")
                    .m_structZoneInletSet.IsByPosition = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "m_structZoneInletSet.IsByPosition"), eCol.value)
                End With
            Case 18 To 23
                With m_objSys_VentAndCurtainLevelsTableVer5
                    .m_structZoneInletSet.Compensation = Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.Compensation")
                    .m_structZoneInletSet.CompensationDelay = Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.CompensationDelay")
                    .m_structZoneInletSet.Hysteresis = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.Hysteresis"))
                    .m_structZoneInletSet.MaxCompnsationOpening = Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.maxCompnsationOpening")
                    .m_structZoneInletSet.IsByPosition = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "m_structZoneInletSet.IsByPosition"), eCol.value)
                End With
            ' Case Else also catches 0 and negative versions, not only 24 and above. It is the
            ' only branch that writes AbsMinPosition and MotorDelay.
            Case Else
                With m_objSys_VentAndCurtainLevelsTableVer7
                    .m_structZoneInletSet.Compensation = Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.Compensation")
                    .m_structZoneInletSet.CompensationDelay = Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.CompensationDelay")
                    .m_structZoneInletSet.Hysteresis = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.Hysteresis"))
                    .m_structZoneInletSet.MaxCompnsationOpening = Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.maxCompnsationOpening")
                    .m_structZoneInletSet.IsByPosition = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "m_structZoneInletSet.IsByPosition"), eCol.value)
                    m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.AbsMinPosition = dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "m_structZoneInletSet.AbsMinPosition"), eCol.value)
                    .m_structZoneInletSet.MotorDelay = CLng(Utilities.GetValueFromGridByName(dg_table, "m_structZoneInletSet.MotorDelay"))
                End With
        End Select
    End Sub
    ''' <summary>
    ''' Returns the none label for 0. For 1 to 20 it returns the tunnel fan label followed by the
    ''' raw number, for example 5 gives the label then 5. For 21 to 30 it returns the exhaust label
    ''' with the number unshifted, so 25 gives the label then 25. Any other value returns an empty
    ''' string.
    ''' </summary>
    Private Function Get2ndPressureString() As String
        Dim str As String = ""
        Select Case m_objSys_StaticPressure.m_structSysPressure.SecondPressureFan
            Case 0
                str = Language("Relay_layout_None")
            Case 1 To 20
                str = Language("Relay_layout_TunnelFan") & m_objSys_StaticPressure.m_structSysPressure.SecondPressureFan
            Case 21 To 30
                str = Language("Relay_layout_ExhFan") & m_objSys_StaticPressure.m_structSysPressure.SecondPressureFan
        End Select
        Return str
    End Function
    ''' <summary>
    ''' Takes one element and returns a Boolean, choosing the comparison by runtime type name.
    ''' Strings match case-insensitively, combo_def matches on grid_row, and anything else uses a
    ''' late-bound equality.
    ''' </summary>
    Private Function FindValueIndexInArray(ByVal s) As Boolean
        Select Case s.GetType.Name
            Case "String"
                If s.ToLower = SearchedValue.ToLower Then Return True
            Case "combo_def"
                Dim item As combo_def = s
                If item.grid_row = SearchedValue Then Return True
            Case Else
                If s = SearchedValue Then Return True
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Empties the list and then inserts each new element at its own index, so the result follows
    ''' argument order. Calling it with no elements leaves the list empty.
    ''' </summary>
    Private Sub change_array_content(ByRef target_array As List(Of String), ByVal ParamArray new_elements() As String)
        target_array.RemoveRange(0, target_array.Count)
        For index As Integer = 0 To new_elements.Length - 1
            target_array.Insert(index, new_elements(index))
        Next index
    End Sub
#End Region

End Class
