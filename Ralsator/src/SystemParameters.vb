' Holds the system-parameter settings table in a SystemParameters_Struct and exposes its
' minimum-ventilation and min/max-level parts as properties. InitializeTable picks up a
' FeedQuantityUpdate from the related objects, prepares the struct for the table version,
' registers one-decimal display formats keyed by struct field names, and fills localized text
' lists. TransmitData sends this table first and then the linked feed-quantity table with the same
' addressing, failing if either send fails. CopyData dispatches on Table_Version to a
' version-specific copy routine, and versions below 5 copy nothing.
Partial Public Class SystemParameters
    Inherits SolnoLio.cPlatinumTable
    
    Protected m_objSystemParameters                            As SystemParameters_Struct
    Protected m_objFeedQuantityUpdate                          As FeedQuantityUpdate

    Protected ParamsFormat As New Collection
    Protected SearchedValue = "" ' sometimes we need to use "word" in order to search string in cell value written in this not empty
    Protected header_rows() As Byte
    Protected header_rows_list As New List(Of Integer)
    Protected combo_rows As New List(Of Object)
    Protected Decimal_rows As New List(Of Object)
    ''' <summary>
    ''' Filled in InitializeTable with three localized choices in this order: both bins, feed bin 1,
    ''' feed bin 2.
    ''' </summary>
    Private m_strListActiveFeeder As New List(Of String)
    Private Const ADVANCED As Integer = 1
    ''' <summary>
    ''' Filled in InitializeTable with upper-cased labels in the order outside, inside, attic.
    ''' </summary>
    Protected m_listStrInOutAtticText As New List(Of String)

    Public Sub New()
        m_intTableCommandID = 57
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Property GetSys_MinVent() As Sys_MinVent_Struct
        Get
            Return m_objSystemParameters.Min_Vent
        End Get
        Set(ByVal value As Sys_MinVent_Struct)
            m_objSystemParameters.Min_Vent = value
        End Set
    End Property

    Public Property GetSys_SoftMinMaxLevel() As Sys_MinMaxLevel_Struct
        Get
            Return m_objSystemParameters.Min_Max_Level
        End Get
        Set(ByVal value As Sys_MinMaxLevel_Struct)
            m_objSystemParameters.Min_Max_Level = value
        End Set
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Matching uses the exact runtime type name, so a derived type is not picked up, and if
        ' several match, the last one wins.
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "FeedQuantityUpdate"
                    m_objFeedQuantityUpdate = _RelatedObjects(i)
            End Select
        Next
        ' Uses the same Table_Version value that CopyData later dispatches on.
        m_objSystemParameters.init(Table_Version)

        initParamFormatCollection()
        'set row 17-18 (3 variables)
        m_strListActiveFeeder.AddRange({Language("PP_Both"), Language("PP_ActiveFeedBin") & "1", Language("PP_ActiveFeedBin") & "2"})
        m_listStrInOutAtticText.AddRange({Language("PP_Out").ToString.ToUpper, Language("PP_Inside").ToString.ToUpper, Language("PP_Attic").ToString.ToUpper})

    End Sub

    Private Sub initParamFormatCollection()
        ' Each key is "StructName.Field". Collection.Add throws on a duplicate key, so this
        ' routine can only run once per instance. "{0:0.0}" shows one decimal place, for example 3
        ' as "3.0" and 12.34 as "12.3".
        ParamsFormat.Add("{0:0.0}", "Sys_TempCurve_Struct.Reminder")
        ParamsFormat.Add("{0:0.0}", "Sys_TempCurve_Struct.Target_Hyst")
        ParamsFormat.Add("{0:0.0}", "Sys_TempCurve_Struct.Heater_Hyst")
        ParamsFormat.Add("{0:0.0}", "Sys_TempCurve_Struct.Fast_Cool_respond")
        ParamsFormat.Add("{0:0.0}", "Sys_TempCurve_Struct.Non_Brood_diff")


        ParamsFormat.Add("{0:0.0}", "Sys_RadiantHeaters_Struct.Rad_Diff")
        ParamsFormat.Add("{0:0.0}", "Sys_RadiantHeaters_Struct.High_Rad_Diff")
        
        ParamsFormat.Add("{0:0.0}", "Sys_MinMaxLevel_Struct.Soft_Diff")
        ParamsFormat.Add("{0:0.0}", "Sys_StaticPressure_Struct.Pressure_Low_Temp")
        ParamsFormat.Add("{0:0.0}", "Sys_StaticPressure_Struct.Pressure_Hi_Temp")
        
        ParamsFormat.Add("{0:0.0}", "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel")
        ParamsFormat.Add("{0:0.0}", "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel")
        
        ParamsFormat.Add("{0:0.0}", "Sys_CoolPad_Struct.Cool_Temp_Hyst")
        ParamsFormat.Add("{0:0.0}", "Sys_CoolPad_Struct.Cool_Hum_Hyst")
        
        ParamsFormat.Add("{0:0.0}", "Sys_Foggers_Struct.Foog_Temp_Hyst")
        ParamsFormat.Add("{0:0.0}", "Sys_Foggers_Struct.Foog_Hum_Hyst")
        
        ParamsFormat.Add("{0:0.0}", "Sys_EmergencySet_Struct.Back_High_Diff")
        ParamsFormat.Add("{0:0.0}", "Sys_EmergencySet_Struct.Backup_Low_Diff")
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As System.UInt16) As Boolean
        ' The base table is sent first. If it fails, the feed-quantity table is not sent at all.
        If Not MyBase.TransmitData(Primery, Secondery, offset) Then
            Return False
        End If
        If Not m_objFeedQuantityUpdate Is Nothing Then
            ' Moves the object's class values into its table before sending, so the send carries
            ' the current values rather than stale table contents.
            m_objFeedQuantityUpdate.CopyData(DalnoMex.DataDirection.ClassToTable)
            If Not m_objFeedQuantityUpdate.TransmitData(Primery, Secondery, offset) Then
                Return False
            End If
        End If
        Return True
    End Function
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If (Table_Version = 5) Then
            CopyDataVer5(data_direction)
        ElseIf (Table_Version = 6) Then
            CopyDataVer6(data_direction)
        ElseIf (Table_Version >= 7) Then
            CopyDataVer7(data_direction)
        End If
    End Sub
End Class
