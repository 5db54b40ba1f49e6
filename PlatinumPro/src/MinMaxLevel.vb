''' <summary>
''' The Min/Max level entry: CreateTable gives the table of the level control the controller
''' is set to (by day, by weight or by time).
''' </summary>
Public Class MinMaxLevel
    Inherits cPlatinumTableFactoryWrapper

    Public Overrides Function CreateTable(ByVal TablePreferncesSet As Object) As cTable
        InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case CType(LevelControl, DalnoMex.LevelControl)
            Case DalnoMex.LevelControl.CM_ByTime
                m_objActiveObject = CType(CreateObjectReference("MinMaxLevelByTime", False, True), cTable)
            Case DalnoMex.LevelControl.CM_ByWeight, DalnoMex.LevelControl.CM_SoftMin
                m_objActiveObject = CType(CreateObjectReference("MinMaxLevelWeight", False, True), cTable)
            Case Else
                m_objActiveObject = CType(CreateObjectReference("MinMaxLevelDay", False, True), cTable)
        End Select
        Return m_objActiveObject
    End Function
End Class
