' Shows and edits the CO2 treatment table (command 134) as a two-row grid, and packs it into and
' out of conv_buf for two wire layouts chosen by Table_Version. Versions 1 to 3 send a relay code
' straight from m_ListEnumFanCombo. Later versions send a code that the combos map in two steps:
' m_intComboList turns a combo position into a code, and m_strComboList turns that code into its
' text. InitializeTable must run first so the combo maps exist before CopyData,
' PrepareGridForDisplay or UpdateStruct use them. A TargetToHost copy also fills
' m_strSelectedDevice, which the version 4 grid shows.
Imports System.Windows.Forms
Imports DalnoMex.Utilities

Public Class Sys_CO2
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Relay code sent in versions 1 to 3; it comes from m_ListEnumFanCombo, so 0 is the entry at
    ''' position 0.
    ''' </summary>
    Private Ventilation_Compensation As Short '' 0x01
    Private m_intCO2Treatment As Byte '' 0x02 System.Byte
    ''' <summary>
    ''' Version 1 to 3 combo: position in the list gives the relay code, with position 0 always
    ''' holding code 0.
    ''' </summary>
    Private m_ListEnumFanCombo As New List(Of modConsts.Relays)
    ''' <summary>
    ''' Version 4+ display texts keyed by code (0, 1 or a relay code), not by combo position.
    ''' </summary>
    Private m_strComboList As New Dictionary(Of Short, String)
    ''' <summary>
    ''' Version 4+ map from combo position to code; positions 0 and 1 map to themselves and each fan
    ''' found takes the next position.
    ''' </summary>
    Private m_intComboList As New Dictionary(Of Short, Short)
    Private m_strSelectedDevice As String
    ''' <summary>
    ''' Code sent in versions 4 and later, where 0 and 1 are the fixed entries and any other value
    ''' is a relay code.
    ''' </summary>
    Private m_Fan As Short

    Public Sub New()
        ' The same command ID is set by Sys_CO2New, so both classes describe one controller table.
        m_intTableCommandID = 134
        _ShowColumnsHeader = False
    End Sub

#Region "StructProperty"
    Public Property VentilationCompensation() As Short
        Get
            Return Ventilation_Compensation
        End Get
        Set(ByVal Value As Short)
            ' The value given is a combo position, not a relay code; position 0 stores 0 and
            ' position 2 stores the second fan found in the layout.
            Ventilation_Compensation = m_ListEnumFanCombo.Item(Value)
        End Set
    End Property

    Public Property CO2Treatment() As Byte 'true=1
        Get
            Return m_intCO2Treatment
        End Get
        Set(ByVal Value As Byte)
            m_intCO2Treatment = Value
        End Set
    End Property

    Public Property Fan() As Short
        Get
            Return m_Fan
        End Get
        Set(ByVal Value As Short)
            ' Takes a combo position: with fans A and B in the layout, 3 stores B's relay code,
            ' and an unknown position throws KeyNotFoundException.
            m_Fan = m_intComboList.Item(Value)
        End Set
    End Property
    Public Property strSelectedDevice() As String
        Get
            Return m_strSelectedDevice
        End Get
        Set(ByVal Value As String)
            m_strSelectedDevice = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Index is a code (0, 1 or a relay code), not a combo position.
    ''' </summary>
    Default Public ReadOnly Property ComboListItem(ByVal Index As Short) As String
        Get
            Return m_strComboList.Item(Index)
        End Get
    End Property
    ''' <summary>
    ''' Index is a combo position; the Short code is returned converted to String.
    ''' </summary>
    Public ReadOnly Property ComboIntItem(ByVal Index As Short) As String
        Get
            Return m_intComboList.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' The count includes the two fixed entries, so it is 2 plus the number of fans found.
    ''' </summary>
    Public ReadOnly Property TotalComboItems() As Short
        Get
            Return m_strComboList.Count
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet)
        ' Versions 1 to 3 build only m_ListEnumFanCombo, and every other version builds the two
        ' dictionaries.
        Select Case Table_Version
            Case 1 To 3
                Dim relay As modConsts.Relays
                Dim value As modConsts.Relays
                m_ListEnumFanCombo.Clear()
                ' Position 0 is the no-fan entry, so the stored code is 0 when it is chosen.
                m_ListEnumFanCombo.Add(0)
                For relay = modConsts.Relays.TUN_FAN1 To modConsts.Relays.EXH_FAN10
                    If RelayExist(_RelaysLayout, relay) Then m_ListEnumFanCombo.Add(relay)
                Next 'relay
                ' Only writes each relay of the layout to the log; the combos do not depend on
                ' this loop.
                For Each element In _RelaysLayout
                    value = CShort(element)
                    WriteLoggerFile(, , , , "Relay: " & value.ToString & " Code: " & Val(value))
                Next
            Case Else
                m_strComboList.Clear()
                m_intComboList.Clear()

                ' Codes 0 and 1 are fixed entries that are present whatever the relay layout
                ' holds.
                m_strComboList.Add(0, Language.Item("PP_TreatmentBy0"))
                m_strComboList.Add(1, Language.Item("PP_Level"))

                Dim relay As modConsts.Relays
                For relay = modConsts.Relays.TUN_FAN1 To modConsts.Relays.TUN_FAN20
                    If RelayExist(_RelaysLayout, relay) Then m_strComboList.Add(relay, Language("Relay_layout_TunnelFan") & relay - 64)
                Next
                For relay = modConsts.Relays.EXH_FAN1 To modConsts.Relays.EXH_FAN10
                    If RelayExist(_RelaysLayout, relay) Then m_strComboList.Add(relay, Language("Relay_layout_ExhFan") & relay - 84)
                Next
                ' Positions start at 2 after the fixed entries; with a tunnel fan T and an exhaust
                ' fan E, the map becomes 0→0, 1→1, 2→T, 3→E.
                Dim i As Byte = 2
                m_intComboList.Add(0, 0)
                m_intComboList.Add(1, 1)
                For relay = modConsts.Relays.TUN_FAN1 To modConsts.Relays.EXH_FAN10
                    If RelayExist(_RelaysLayout, relay) Then
                        m_intComboList.Add(i, relay)
                        i += 1
                    End If
                Next
        End Select

    End Sub

#Region "Communication Required FUNCTIONS"
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' The version picks the buffer layout, and it must match the one InitializeTable built the
        ' combos for.
        Select Case Table_Version
            Case 1 To 3
                CopyDataVer1(data_direction)
            Case Else
                CopyDataVer4(data_direction)
        End Select
    End Sub

    Public Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        ' Field order fixes the buffer layout: the relay code first, then the treatment flag.
        Dim Index As Integer = 1
        ElementConverterA(conv_buf, Ventilation_Compensation, data_direction, Index)
        ElementConverterA(conv_buf, m_intCO2Treatment, data_direction, Index)

    End Sub
    Public Sub CopyDataVer4(ByVal data_direction As DalnoMex.DataDirection)
        Dim Index As Integer = 1

        ' Version 4+ layout: the fan code, the treatment flag, then one spare byte.
        ElementConverterA(conv_buf, m_Fan, data_direction, Index)   '' 0x01 System.Int16
        ElementConverterA(conv_buf, m_intCO2Treatment, data_direction, Index)   '' 0x02 System.Byte
        Dim NotUsed As Byte
        ' A local byte, zero when declared, fills slot 0x03 so the layout keeps its size; a value
        ' read into it is dropped.
        ElementConverterA(conv_buf, NotUsed, data_direction, Index)   '' 0x03 System.Byte


        '' \/ return completed String if the Direction is TargetToHost \/
        If data_direction = DalnoMex.DataDirection.TargetToHost Then
            ' The code must be a key of m_strComboList, or the lookup throws KeyNotFoundException.
            Select Case m_Fan
                Case 0, 1
                    m_strSelectedDevice = m_strComboList.Item(m_Fan)
                Case Else
                    m_strSelectedDevice = m_strComboList.Item(m_Fan)
            End Select
        End If
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Select Case Table_Version
            Case 1 To 3
                ' Row 0 holds the treatment yes/no combo, and row 1 lists the fans in the order of
                ' m_ListEnumFanCombo, so a selected position matches the list index that
                ' UpdateStructVer1 uses.
                dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid.Columns(0).ReadOnly = True
                dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell


                dg_display.ComboCellList(0, 1) = Language.Item("PP_Yes_No0")
                dg_display.ComboCellList(0, 1) = Language.Item("PP_Yes_No1")

                ' Position i here becomes the index that UpdateStructVer1 looks up.
                For i As Integer = 0 To m_ListEnumFanCombo.Count - 1
                    dg_display.ComboCellList(1, 1) = GetRelayLanguageString(m_ListEnumFanCombo.Item(i))
                Next


            Case Else


                dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
                dg_display.TheDataGrid.Columns(0).ReadOnly = True
                dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell

                dg_display.ComboCellList(0, 1) = Language.Item("PP_Yes_No0")
                dg_display.ComboCellList(0, 1) = Language.Item("PP_Yes_No1")
                dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
                ' Entries go in position order: i = 2 looks up m_intComboList(2), the code of the
                ' first fan found, then its text, so the position the user selects equals the key
                ' UpdateStructVer4 uses.
                For i As Integer = 0 To m_strComboList.Count - 1
                    dg_display.ComboCellList(1, 1) = m_strComboList(m_intComboList(i))
                Next
        End Select
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' One label column and one value column, for the treatment flag and the fan.
        m_intTableTotalRows = 2
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 1 To 3
                ConvertDataFromStructureToDataTableVer1(dg_table)
            Case Else
                ConvertDataFromStructureToDataTableVer4(dg_table)

        End Select
    End Sub

    Public Sub ConvertDataFromStructureToDataTableVer1(ByRef dg_table As DalnoMex.datagridTable)
        dg_table(0, 0) = Language("Sys_CO2Level_Struct.CO2TreatmentBelowHeat")
        dg_table(1, 0) = Language("Sys_CO2Level_Struct.Ventilation_Compensation")

        ' The flag's 0 or 1 is appended to build the key PP_Yes_No0 or PP_Yes_No1.
        dg_table(0, 1) = Language("PP_Yes_No" & m_intCO2Treatment)
        ' The stored relay code is turned back into display text.
        dg_table(1, 1) = GetRelayLanguageString(Ventilation_Compensation)


        UpdateHelpArray(dg_table)
    End Sub

    Public Sub ConvertDataFromStructureToDataTableVer4(ByRef dg_table As DalnoMex.datagridTable)
        dg_table(0, 0) = Language("Sys_CO2Level_Struct.CO2TreatmentBelowHeat")
        dg_table(1, 0) = Language("Sys_CO2_Treatment")

        dg_table(0, 1) = Language("PP_Yes_No" & m_intCO2Treatment)
        ' This text is set only by a TargetToHost copy, so it does not follow an edit to m_Fan
        ' made by UpdateStructVer4.
        dg_table(1, 1) = m_strSelectedDevice

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 1 To 3
                UpdateStructVer1(dg_table, dg_display)
            Case Else
                UpdateStructVer4(dg_table, dg_display)
        End Select
    End Sub

    Public Sub UpdateStructVer1(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' The values read from the combo cells are used as positions, matching the order
        ' PrepareGridForDisplay listed them in.
        m_intCO2Treatment = dg_display.Item(0, 1)
        Ventilation_Compensation = m_ListEnumFanCombo.Item(dg_display.Item(1, 1))

    End Sub
    Public Sub UpdateStructVer4(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        m_intCO2Treatment = dg_display.Item(0, 1)
        ' Turns the selected position back into a code: position 0 gives 0 and position 2 gives
        ' the first fan found.
        m_Fan = m_intComboList(dg_display.Item(1, 1))
    End Sub
#End Region
End Class
