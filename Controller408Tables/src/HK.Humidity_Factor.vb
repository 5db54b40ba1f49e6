''' <summary>
''' Extends the inherited humidity factor table with a production type that InitializeTable reads.
''' ProductionType must be set before InitializeTable for the egg room sensor caption to be added.
''' </summary>
Public Class HumidityFactor
    Inherits Controller_406_Tables.HumidityFactor

    Protected m_enumProductionType As DalnoMex.PP_ProductionType

    ''' <summary>The controller's production type, set from the table preferences.</summary>
    Public Property ProductionType As DalnoMex.PP_ProductionType
        Get
            Return m_enumProductionType
        End Get
        Set(value As DalnoMex.PP_ProductionType)
            m_enumProductionType = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Replaces the factor array allocated by the base with four elements, indices 0 to 3.
        MyBase.m_arrayIntHumidityFactor = New Int16(3) {}
        If m_enumProductionType = DalnoMex.PP_ProductionType.Egg_Room Then
            m_listSensorText.Add(Language("Temp_Def_EGG_ROOM"))
        End If
    End Sub

End Class
