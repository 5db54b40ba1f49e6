' Moves a 50-entry water-on-demand schedule between the raw buffer conv_buf and a display grid, in
' one of two layouts chosen by Table_Version. Version 1 records carry valve, day, from time and to
' time. Later versions carry day, from time, one active flag per water-on-demand input device, and
' a pressure value that exists only when a pressure transducer is connected in the "WOD" group.
' InitializeTable picks the record type, builds the device name map and empties the record lists.
' CopyData then fills the lists from the buffer or writes them back, and SetRowsAndColsNum and
' PrepareGridForDisplay shape the grid. The conversion and update methods move values between
' records and cells, using the same column order: day, time, flags, pressure.
Imports DalnoMex

Public Class WaterOnDemand
    Inherits cPlatinumProTable

#Region "Variables"

#Region "Constants"
    ''' <summary>
    ''' Typed as Object so the same loop code can reach fields of either record class through late
    ''' binding. It holds the record currently being converted.
    ''' </summary>
    Protected m_structWaterOnDemand As Object
    ''' <summary>
    ''' Number of records per table, used for the row count and every record loop.
    ''' </summary>
    Private Const ARRAY_SIZE As Int16 = 50
#End Region 'Constants

#Region "Properties"
    ''' <summary>
    ''' WaterOnDemand_Struct:
    ''' </summary>
    ''' <remarks></remarks>

    Private m_listStructWaterOnDemand As List(Of WaterOnDemand_Struct) = New List(Of WaterOnDemand_Struct)
    Private m_listStructWaterOnDemandVer2 As List(Of WaterOnDemand_Struct_Ver2) = New List(Of WaterOnDemand_Struct_Ver2)
    ''' <summary>
    ''' Maps device ID to a display name made of the group display name, a space and the device
    ''' number, for example "name 3". Its entry count sets how many flags CopyDataVer2 converts, and
    ''' its key order sets the flag column headers.
    ''' </summary>
    Private m_listWOD As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
#End Region 'Properties


#End Region 'Variables


#Region "Methods"

    Public Sub New()
        m_intTableCommandID = 165
        _ShowColumnsHeader = True
        enable_send_to = True
        ' The table size is read from the controller rather than fixed locally.
        m_boolReadTableSizeFromController = True

    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim intFilterTypeVersion As Integer = MyBase.Table_Version

        ' Version 1 uses the plain record; any other version, including 0, uses the version 2
        ' record.
        Select Case intFilterTypeVersion
            Case 1
                m_structWaterOnDemand = New WaterOnDemand_Struct
            Case Else
                m_structWaterOnDemand = New WaterOnDemand_Struct_Ver2
                ' Cleared before rebuilding because Dictionary.Add throws on a duplicate key if
                ' InitializeTable runs again.
                m_listWOD.Clear()
                Dim lstWodIDs As List(Of Integer) = New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("WaterOnDemand", TypeOfIO.Output, True))

                ' When no input device in the group is connected, the map stays empty and version
                ' 2 records carry no flags.
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WaterOnDemand", TypeOfIO.Output, CARD_KIND.INPUT_GENERAL) Then

                    Dim intNumberOfWod As Integer = lstWodIDs.Count() - 1
                    For i As Integer = 0 To intNumberOfWod
                        m_listWOD.Add(lstWodIDs(i), m_objDevicesGroupsManager.GroupNameForDisplay("WaterOnDemand", CARD_KIND.INPUT_GENERAL) & " " & CStr(m_objDevicesGroupsManager.DeviceNumber(lstWodIDs(i))))
                    Next i
                End If

        End Select

        ' Both lists are emptied so a following CopyData to the structure appends exactly 50 fresh
        ' records.
        m_listStructWaterOnDemand.Clear()
        m_listStructWaterOnDemandVer2.Clear()
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Select Case MyBase.Table_Version()
            Case 1
                CopyDataVer1(data_direction)
            Case Else
                CopyDataVer2(data_direction)
        End Select
    End Sub
    ''' <summary>
    ''' Converts the four fields in this fixed order for each record, and that order is the record
    ''' layout in conv_buf. Toward the structure it appends new records; in the other direction it
    ''' reads record i, so the list must already hold 50 entries or List indexing throws.
    ''' </summary>
    Public Sub CopyDataVer1(data_direction As DataDirection)
        Dim byteVersion As Integer = 1

        For i As Integer = 0 To ARRAY_SIZE - 1
            If data_direction = DataDirection.ToStructure Then
                m_structWaterOnDemand = New WaterOnDemand_Struct
            Else
                m_structWaterOnDemand = m_listStructWaterOnDemand(i)
            End If
            'Valve
            Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.Valve, data_direction, byteVersion)

            'Day
            Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.Day, data_direction, byteVersion)
            'FromTime
            Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.FromTime, data_direction, byteVersion)
            'ToTime
            Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.ToTime, data_direction, byteVersion)

            If data_direction = DataDirection.ToStructure Then
                m_listStructWaterOnDemand.Add(m_structWaterOnDemand)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Layout per record is day, from time, one Short per m_listWOD entry, then pressure only when
    ''' a transducer is connected. For example, 3 devices plus a transducer give day, time, three
    ''' flags and pressure.
    ''' </summary>
    Public Sub CopyDataVer2(data_direction As DataDirection)
        Dim byteVersion As Integer = 1
        ' Scratch value for reading one flag. Being a Short, its value is copied on Add, so the
        ' single variable is reused for every flag.
        Dim shtActiveFromWod As Short
        For i As Integer = 0 To ARRAY_SIZE - 1
            If data_direction = DataDirection.ToStructure Then
                m_structWaterOnDemand = New WaterOnDemand_Struct_Ver2
            Else
                m_structWaterOnDemand = m_listStructWaterOnDemandVer2(i)
            End If
            'Day
            Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.Day, data_direction, byteVersion)

            'FromTime
            Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.FromTime, data_direction, byteVersion)
            'Valves
            For shtValveIndex As Int16 = 0 To m_listWOD.Count() - 1

                If data_direction = DataDirection.ToStructure Then

                    ' A new record's Active list starts empty, so each flag is read first and then
                    ' appended.
                    Utilities.ElementConverterA(conv_buf, shtActiveFromWod, data_direction, byteVersion)
                    m_structWaterOnDemand.Active.Add(shtActiveFromWod)
                Else
                    ' Writing back indexes the existing list, so Active must have at least as many
                    ' entries as m_listWOD.
                    Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.Active(shtValveIndex), data_direction, byteVersion)
                End If
            Next

            'Presuure Unit

            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.Output, CARD_KIND.PRESSURE_TRANSDUCER) Then
                Utilities.ElementConverterA(conv_buf, CType(m_structWaterOnDemand, WaterOnDemand_Struct_Ver2).Pressure, data_direction, byteVersion)
            End If
            If data_direction = DataDirection.ToStructure Then
                m_listStructWaterOnDemandVer2.Add(m_structWaterOnDemand)
            End If
        Next
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        'Using NumberFormatInfo to set the number of digits did not work as excpted.
        'We use the method of setting a specific format for each column.
        'If there is a more dynamic way of doing it, we can replace the code to match it.
        dg_display.CaptionText = m_strTableCaption
        ' Centers every column counted by SetRowsAndColsNum, which must run first.
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next i
        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language.Item("PP_WOD_Header1").ToString()
        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.ColumnFormat(1) = "{00:00}"

        Select Case MyBase.Table_Version()
            Case 1
                dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_WOD_Header2").ToString()
                dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("PP_WOD_Header3").ToString()
                dg_display.TheDataGrid.Columns(3).HeaderText = Language.Item("PP_WOD_Header4").ToString()
                dg_display.ColumnFormat(2) = "{00:00}"
                dg_display.ColumnFormat(3) = "{0:0}"
            Case Else
                ' Columns 0 and 1 hold day and time, so device columns start at index 2.
                Dim byteNumberOfColumnsTakenSoFar As Byte = 2
                Dim strTemp As String = ""

                dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("TimeStrWithFormat").ToString()

                'Valves
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WaterOnDemand", TypeOfIO.Output, CARD_KIND.INPUT_GENERAL) Then

                    ' Adds one check-box column per connected device, headed with the name at the
                    ' same position in m_listWOD's key order.
                    Dim intNumberOfWod As Integer = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("WaterOnDemand", TypeOfIO.Output) - 1
                    For i As Integer = 0 To intNumberOfWod
                        dg_display.TheDataGrid.Columns(byteNumberOfColumnsTakenSoFar).HeaderText = m_listWOD(m_listWOD.Keys(i))
                        dg_display.ColumnPresentation(byteNumberOfColumnsTakenSoFar) = New DataGridViewCheckBoxCell()
                        byteNumberOfColumnsTakenSoFar += 1
                    Next i
                End If

                'Presuure Unit

                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.Output, CARD_KIND.PRESSURE_TRANSDUCER) Then
                    ' Chooses the pressure header unit and format. With the Pascal setting the
                    ' label is built from the psi key; with NONE values show as whole numbers;
                    ' other units show two decimals.
                    Select Case PressureUnit
                        Case PressureUnits.Pascal
                            strTemp = Language.Item("PP_Pressure_Unit" & PressureUnits.psi)
                            dg_display.ColumnFormat(byteNumberOfColumnsTakenSoFar) = "{0:0.00}"
                        Case PressureUnits.NONE
                            strTemp = Language.Item("PP_Pressure_Unit" & PressureUnit)
                            dg_display.ColumnFormat(byteNumberOfColumnsTakenSoFar) = "{0:0}"
                        Case Else
                            strTemp = Language.Item("PP_Pressure_Unit" & PressureUnit)
                            dg_display.ColumnFormat(byteNumberOfColumnsTakenSoFar) = "{0:0.00}"

                    End Select
                    ' The header reads as the pressure title followed by the unit in brackets.
                    dg_display.TheDataGrid.Columns(byteNumberOfColumnsTakenSoFar).HeaderText = Language.Item("PP_WOD_Header6").ToString & " (" & strTemp & ")"

                End If

        End Select

        Return True
    End Function
    ''' <summary>
    ''' Rows are always 50. Version 1 has 4 columns; otherwise 2 fixed columns, plus one per
    ''' connected device, plus one for a transducer. For example, 3 devices and a transducer give 6
    ''' columns.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = ARRAY_SIZE
        Select Case MyBase.Table_Version()
            Case 1
                m_intTableTotalColumns = 4
            Case Else
                m_intTableTotalColumns = 2

                'add one column per maumal water on demand and one column for pressure transducer


                'Valves
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WaterOnDemand", TypeOfIO.Output, CARD_KIND.INPUT_GENERAL) Then

                    Dim intNumberOfWod As Integer = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("WaterOnDemand", TypeOfIO.Output) - 1
                    For i As Integer = 0 To intNumberOfWod
                        ' Adds one per connected device, the same count PrepareGridForDisplay uses
                        ' for its check-box columns.
                        m_intTableTotalColumns += 1
                    Next i
                End If

                'Pressure Unit (PT) 
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.Output, CARD_KIND.PRESSURE_TRANSDUCER) Then
                    m_intTableTotalColumns += 1
                End If
        End Select

    End Sub
    ''' <summary>
    ''' ConvertDataFromStructureToDataTable: Convert the Raw from the structure to the table column according to the
    ''' table specification.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If MyBase.Table_Version() = 1 Then
            ConvertDataFromStructureToDataTableVer1(dg_table)
        Else
            ConvertDataFromStructureToDataTableVer2(dg_table)
        End If

    End Sub
    ''' <summary>
    ''' Grid order is day, from time, to time, then valve, which differs from the buffer order where
    ''' the valve comes first. Times are shown as text via FromNumToTime.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer1(ByRef dg_table As datagridTable)
        For i As Integer = 0 To ARRAY_SIZE - 1
            m_structWaterOnDemand = m_listStructWaterOnDemand(i)
            dg_table.AddData(m_structWaterOnDemand.Day, i, 0)
            dg_table.AddData(Utilities.FromNumToTime(m_structWaterOnDemand.FromTime), i, 1)
            dg_table.AddData(Utilities.FromNumToTime(m_structWaterOnDemand.ToTime), i, 2)
            dg_table.AddData(m_structWaterOnDemand.Valve, i, 3)
        Next
        UpdateHelpArray(dg_table)
    End Sub
    Public Sub ConvertDataFromStructureToDataTableVer2(ByRef dg_table As datagridTable)
        Dim byteColumnNumber As Byte
        For i As Integer = 0 To ARRAY_SIZE - 1
            m_structWaterOnDemand = m_listStructWaterOnDemandVer2(i)
            dg_table.AddData(m_structWaterOnDemand.Day, i, 0)
            dg_table.AddData(Utilities.FromNumToTime(m_structWaterOnDemand.FromTime), i, 1)

            byteColumnNumber = 2

            ' The number of flag columns follows each record's Active list, and pressure takes the
            ' next column after the last flag.
            For shtIndex As Int16 = 0 To m_structWaterOnDemand.Active.count - 1
                dg_table.AddData(m_structWaterOnDemand.Active(shtIndex), i, byteColumnNumber)
                byteColumnNumber += 1
            Next

            'Pressure Unit
            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.Output, CARD_KIND.PRESSURE_TRANSDUCER) Then
                ' A zero pressure is shown as a raw 0; any other value is converted for display by
                ' PressureToViewWithoutNone.
                If m_structWaterOnDemand.Pressure <> 0 Then
                    dg_table.AddData(PressureToViewWithoutNone(CType(m_structWaterOnDemand, WaterOnDemand_Struct_Ver2).Pressure), i, byteColumnNumber)
                Else
                    dg_table.AddData(m_structWaterOnDemand.Pressure, i, byteColumnNumber)
                End If
            End If
        Next
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay,
                                      Optional ByRef AbortTransmit As Boolean = False)
        ' Only the version 2 path can set AbortTransmit; version 1 never changes it.
        If MyBase.Table_Version() = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        Else
            UpdateStructVer2(dg_table, dg_display, AbortTransmit)
        End If
    End Sub
    Public Sub UpdateStructVer1(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay,
                                      Optional ByRef AbortTransmit As Boolean = False)
        For i As Integer = 0 To ARRAY_SIZE - 1
            m_structWaterOnDemand = m_listStructWaterOnDemand(i)
            ' Once its cells convert, the record is removed and reinserted at the same index,
            ' which keeps the list order and its count of 50.

            m_structWaterOnDemand.Day = CShort((dg_table.Item(i, 0, True)))
            ' Time cell text is converted back to its stored number, reversing FromNumToTime.
            m_structWaterOnDemand.FromTime = (Utilities.FromTimeToNum(CStr(dg_table.Item(i, 1, True))))
            m_structWaterOnDemand.ToTime = (Utilities.FromTimeToNum(CStr(dg_table.Item(i, 2, True))))
            m_structWaterOnDemand.Valve = CSng((dg_table.Item(i, 3, True)))
            m_listStructWaterOnDemand.RemoveAt(i)
            m_listStructWaterOnDemand.Insert(i, m_structWaterOnDemand)
        Next
    End Sub
    Public Sub UpdateStructVer2(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay,
                                      Optional ByRef AbortTransmit As Boolean = False)
        ' Any conversion error ends the loop and sets AbortTransmit, so the table is not sent.
        Try


            ' The bound 49 matches ARRAY_SIZE, and the list must already hold 50 records.
            For i As Integer = 0 To 49
                m_structWaterOnDemand = m_listStructWaterOnDemandVer2(i)

                m_structWaterOnDemand.Day = CShort((dg_table.Item(i, 0, True)))
                m_structWaterOnDemand.FromTime = (Utilities.FromTimeToNum(CStr(dg_table.Item(i, 1, True))))

                Dim byteColumnNumber As Byte = 2
                For shtIndex As Int16 = 0 To m_structWaterOnDemand.Active.count - 1
                    ' Only the text "False" stores 0; any other cell value, including "True",
                    ' stores 1.
                    If dg_table.Item(i, byteColumnNumber, True) = "False" Then
                        m_structWaterOnDemand.Active(shtIndex) = 0
                    Else
                        m_structWaterOnDemand.Active(shtIndex) = 1
                    End If
                    byteColumnNumber += 1

                Next shtIndex
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.Output, CARD_KIND.PRESSURE_TRANSDUCER) Then
                    ' Reads the cell right after the last flag; with 3 flags that is column 5. The
                    ' value is converted for sending by PressureToTransmit.
                    CType(m_structWaterOnDemand, WaterOnDemand_Struct_Ver2).Pressure = PressureToTransmit(CSng(dg_table.Item(i, byteColumnNumber, True)))
                End If
                m_listStructWaterOnDemandVer2.RemoveAt(i)
                m_listStructWaterOnDemandVer2.Insert(i, m_structWaterOnDemand)
            Next
        Catch ex As Exception
            AbortTransmit = True
        End Try
    End Sub

#Region "Structures"
    ''' <summary>
    ''' Records are classes, so a variable taken from a list refers to the same object the list
    ''' holds.
    ''' </summary>
    Public Class WaterOnDemand_Struct
        Public Valve As Short
        Public Day As Short
        Public FromTime As Short
        Public ToTime As Short
        Public Sub New()
        End Sub
    End Class
    ''' <summary>
    ''' Keeps the inherited Valve and ToTime fields, but the version 2 paths neither convert nor
    ''' display them.
    ''' </summary>
    Public Class WaterOnDemand_Struct_Ver2
        Inherits WaterOnDemand_Struct
        ''' <summary>
        ''' One Short per water-on-demand device. UpdateStructVer2 writes 0 or 1, and the list is
        ''' empty for a new record.
        ''' </summary>
        Public Active As List(Of Short) = New List(Of Short)
        Public Pressure As Single

    End Class
#End Region 'Structures
#End Region 'Methods
End Class
