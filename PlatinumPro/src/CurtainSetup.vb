' Connects curtain-type master devices to potentiometer slave devices and maps each row's open
' time, close time and, in later table versions, wind direction and a StopFan flag between
' controller records and a grid. Table_Version picks the record class in InitializeTable, and the
' Copy, Convert and UpdateStruct methods each branch on that same version.
' m_listStructCurtainSetup holds one record per grid row, in row order, and all of these methods
' share it. m_structCurtainSetup serves as a scratch reference to the current row's record.
' ValueValidation and ValidateSlaveComboSelection check each edited cell and restore a rejected
' value from help_array.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class CurtainSetup

    Inherits ConnectDeviceToDeviceTableBaseClass


    ''' <summary>
    ''' Record versions build on each other through inheritance, so a version 3 record also carries
    ''' every version 1 and version 2 field.
    ''' </summary>
    Public Class structCurtainSetup

        Public mStructCurtainData As structChaneDevicesSetup
        Public mOpenTime As Short
        Public mCloseTime As Short

    End Class
    Public Class structCurtainSetup_Ver2
        Inherits structCurtainSetup

        Public mWindDir As Short

    End Class
    Public Class structCurtainSetup_Ver3
        Inherits structCurtainSetup_Ver2

        Public StopFan As Byte

    End Class


    ''' <summary>
    ''' One record per table row, with list index i matching grid row i. InitializeTable empties it,
    ''' and CopyData refills it when the direction is FromGridToTable.
    ''' </summary>
    Private m_listStructCurtainSetup As New List(Of structCurtainSetup)


    ''' <summary>
    ''' Declared as Object so the same late-bound field accesses work on whichever record version is
    ''' current. Fields that only exist in later versions are reached through CType casts.
    ''' </summary>
    Protected m_structCurtainSetup As Object

    ''' <summary>
    ''' These constants match the literal column indexes used below: 3 is open time, 4 is close
    ''' time, 5 is wind direction and 6 is StopFan. When StopFan sits beside the wind column, it
    ''' moves to column 5 on PP_Platinum in version 3.
    ''' </summary>
    Private Const TIME_OPEN_COLUMN As Byte = 3
    Private Const TIME_CLOSE_COLUMN As Byte = 4
    Private Const WIN_DIR_COLUMN As Byte = 5
    Private Const STOPFAN As Byte = 6


    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 54
        enable_send_to = True
        m_enumSlaveDeviceCardKind = CARD_KIND.kindPOTENCIOMETER
        m_strSlaveDeviceGroupName = "Potentiometer"
        ' Only devices from these master groups can appear as rows in this table.
        m_listStrMasterDevicesGroups.AddRange(New String() {"InletOpen", "TunnelOpen" _
                                                           , "CurtainOpen", "AtticOpen", "ZoneInletOpen"})
        m_boolReadTableSizeFromController = True


    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_strSlaveDeviceGroupDisplayName = m_objDevicesGroupsManager.GroupNameForDisplay( _
            "Potentiometer", CARD_KIND.kindPOTENCIOMETER)

        MASTER_DEVICE_COLUMN_HEADER_TEXT = Language.Item("PP_Curtain")
        SLAVE_DEVICE_SELECT_COLUMN_HEADER_TEXT = m_strSlaveDeviceGroupDisplayName
        DEVICE_NUMBER_COLUMN_HEADER_TEXT = "#"

        ' A Table_Version outside 1 to 3 matches no case, so the previous value of
        ' m_structCurtainSetup is left in place.
        Select Case Table_Version
            Case 1
                m_structCurtainSetup = New structCurtainSetup()
            Case 2
                m_structCurtainSetup = New structCurtainSetup_Ver2
            Case 3
                m_structCurtainSetup = New structCurtainSetup_Ver3
        End Select

        ' The record must be created before this line, because its size is measured from the
        ' instance chosen by the Select above.
        m_intRecordSize = sizeof(m_structCurtainSetup) - 1 ' device name for display for grid
        ' The list is cleared so that CopyData, when the direction is FromGridToTable, appends
        ' rows starting again at index 0.
        m_listStructCurtainSetup.Clear()
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' A version with no matching case copies nothing.
        Select Case Table_Version

            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)
            Case 3
                CopyDataVer3(data_direction)

        End Select

    End Sub

    ''' <summary>
    ''' col_loc is handed to every converter call in the record's field order. Reordering or adding
    ''' a call shifts every field that follows it.
    ''' </summary>
    Protected Sub CopyDataVer1(data_direction As DataDirection)
        Dim col_loc As Integer = 1
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            If data_direction = DataDirection.FromGridToTable Then
                m_structCurtainSetup = New structCurtainSetup
            Else
                ' In this direction the list must already hold m_intTableTotalRows records, or
                ' indexing at i fails.
                m_structCurtainSetup = m_listStructCurtainSetup(i)
            End If

            If data_direction = DataDirection.FromGridToTable Then
                ' The device link data comes first, before the two times, matching the field order
                ' of the record class.
                ReadChaneData(m_structCurtainSetup.mStructCurtainData, col_loc)
            Else
                WriteChaneData(m_structCurtainSetup.mStructCurtainData, col_loc)
            End If


            ElementConverterA(conv_buf, m_structCurtainSetup.mOpenTime, data_direction, col_loc)
            ElementConverterA(conv_buf, m_structCurtainSetup.mCloseTime, data_direction, col_loc)


            If data_direction = DataDirection.FromGridToTable Then
                ' A fresh record is appended for each row, so the list order matches the order in
                ' which rows were read.
                m_listStructCurtainSetup.Add(m_structCurtainSetup)
            End If

        Next


    End Sub
    Protected Sub CopyDataVer2(data_direction As DataDirection)
        Dim col_loc As Integer = 1
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            If data_direction = DataDirection.FromGridToTable Then
                m_structCurtainSetup = New structCurtainSetup_Ver2
            Else
                m_structCurtainSetup = m_listStructCurtainSetup(i)
            End If

            If data_direction = DataDirection.FromGridToTable Then
                ReadChaneData(m_structCurtainSetup.mStructCurtainData, col_loc)
            Else
                WriteChaneData(m_structCurtainSetup.mStructCurtainData, col_loc)
            End If

            ElementConverterA(conv_buf, m_structCurtainSetup.mOpenTime, data_direction, col_loc)
            ElementConverterA(conv_buf, m_structCurtainSetup.mCloseTime, data_direction, col_loc)
            ' Version 2 adds the wind direction immediately after the close time.
            ElementConverterA(conv_buf, m_structCurtainSetup.mWindDir, data_direction, col_loc)

            If data_direction = DataDirection.FromGridToTable Then
                m_listStructCurtainSetup.Add(m_structCurtainSetup)
            End If

        Next


    End Sub
    Protected Sub CopyDataVer3(data_direction As DataDirection)
        Dim col_loc As Integer = 1
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            If data_direction = DataDirection.FromGridToTable Then
                m_structCurtainSetup = New structCurtainSetup_Ver3
            Else
                m_structCurtainSetup = m_listStructCurtainSetup(i)
            End If

            If data_direction = DataDirection.FromGridToTable Then
                ReadChaneData(m_structCurtainSetup.mStructCurtainData, col_loc)
            Else
                WriteChaneData(m_structCurtainSetup.mStructCurtainData, col_loc)
            End If

            ElementConverterA(conv_buf, m_structCurtainSetup.mOpenTime, data_direction, col_loc)
            ElementConverterA(conv_buf, m_structCurtainSetup.mCloseTime, data_direction, col_loc)
            ElementConverterA(conv_buf, m_structCurtainSetup.mWindDir, data_direction, col_loc)
            ' StopFan is converted last, after the wind direction, because it is the last field
            ' added in the Ver3 class.
            ElementConverterA(conv_buf, m_structCurtainSetup.StopFan, data_direction, col_loc)

            If data_direction = DataDirection.FromGridToTable Then
                m_listStructCurtainSetup.Add(m_structCurtainSetup)
            End If

        Next


    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' The base class sets up the shared columns first. Only the time and version-specific
        ' headers are set here.
        MyBase.PrepareGridForDisplay(dg_display)

        dg_display.TheDataGrid.Columns(3).HeaderText = Language.Item("PP_Open_sec")
        dg_display.TheDataGrid.Columns(4).HeaderText = Language.Item("PP_Close_sec")

        ' On PP_Platinum, version 2 has no wind direction column, so no header is set for column
        ' 5.
        If (Table_Version = 2 And PlatinumType <> PlatinumModels.PP_Platinum) Then
            dg_display.TheDataGrid.Columns(5).HeaderText = Language.Item("WindDir")
        End If

        If (Table_Version = 3 And PlatinumType <> PlatinumModels.PP_Platinum) Then
            dg_display.TheDataGrid.Columns(5).HeaderText = Language.Item("WindDir")
            dg_display.TheDataGrid.Columns(6).HeaderText = Language.Item("StopFan")
        ElseIf Table_Version = 3 Then
            dg_display.TheDataGrid.Columns(5).HeaderText = Language.Item("StopFan")
        End If


        Return True

    End Function


    ''' <summary>
    ''' Columns 0 to 4 are common. Version 2 without PP_Platinum has 6 columns, version 3 without
    ''' PP_Platinum has 7, version 3 on PP_Platinum has 6, and version 1 has 5.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 5

        If (Table_Version = 2 And PlatinumType <> PlatinumModels.PP_Platinum) Then
            m_intTableTotalColumns += 1
        End If

        If (Table_Version = 3 And PlatinumType <> PlatinumModels.PP_Platinum) Then
            m_intTableTotalColumns += 2
        End If

        If (Table_Version = 3 And PlatinumType = PlatinumModels.PP_Platinum) Then
            m_intTableTotalColumns += 1
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ConvertDataFromStructureToDataTableVer1(dg_table)
        ElseIf Table_Version = 2 Then
            ConvertDataFromStructureToDataTableVer2(dg_table)
        ElseIf Table_Version = 3 Then
            ConvertDataFromStructureToDataTableVer3(dg_table)
        End If
    End Sub
    Public Sub ConvertDataFromStructureToDataTableVer1(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            m_structCurtainSetup = m_listStructCurtainSetup(i)
            ' The shared device link columns are filled from the record's device data, and the
            ' curtain fields then follow from column 3.
            AddChaneDataToTable(m_structCurtainSetup.mStructCurtainData, dg_table, i)

            dg_table.AddData(m_structCurtainSetup.mOpenTime, i, 3)
            dg_table.AddData(m_structCurtainSetup.mCloseTime, i, 4)
        Next

        ' This runs only after every row is filled. ValueValidation restores rejected cells from
        ' help_array.
        UpdateHelpArray(dg_table)

    End Sub
    Public Sub ConvertDataFromStructureToDataTableVer2(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            m_structCurtainSetup = m_listStructCurtainSetup(i)
            AddChaneDataToTable(m_structCurtainSetup.mStructCurtainData, dg_table, i)

            dg_table.AddData(m_structCurtainSetup.mOpenTime, i, 3)
            dg_table.AddData(m_structCurtainSetup.mCloseTime, i, 4)
            ' On PP_Platinum the wind direction is not shown, but it stays in the record, and
            ' UpdateStructVer2 leaves it unchanged.
            If PlatinumType <> PlatinumModels.PP_Platinum Then
                dg_table.AddData(CType(m_structCurtainSetup, structCurtainSetup_Ver2).mWindDir, i, 5)
            End If
        Next

        UpdateHelpArray(dg_table)

    End Sub
    Public Sub ConvertDataFromStructureToDataTableVer3(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            m_structCurtainSetup = m_listStructCurtainSetup(i)
            AddChaneDataToTable(m_structCurtainSetup.mStructCurtainData, dg_table, i)

            dg_table.AddData(m_structCurtainSetup.mOpenTime, i, 3)
            dg_table.AddData(m_structCurtainSetup.mCloseTime, i, 4)
            If PlatinumType <> PlatinumModels.PP_Platinum Then
                dg_table.AddData(CType(m_structCurtainSetup, structCurtainSetup_Ver2).mWindDir, i, 5)
                ' StopFan is shown as text looked up by key. For example, a StopFan of 1 displays
                ' the entry stored under key PP_Yes_No1.
                dg_table.AddData(Language.Item("PP_Yes_No" & CType(m_structCurtainSetup, structCurtainSetup_Ver3).StopFan), i, 6)
            Else
                dg_table.AddData(Language.Item("PP_Yes_No" & CType(m_structCurtainSetup, structCurtainSetup_Ver3).StopFan), i, 5)
            End If
        Next

        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' The version methods always receive a literal False, so this method never changes the
    ''' caller's AbortTransmit.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display, False)
        ElseIf Table_Version = 2 Then
            UpdateStructVer2(dg_table, dg_display, False)
        ElseIf Table_Version = 3 Then
            UpdateStructVer3(dg_table, dg_display, False)
        End If
    End Sub
    Public Sub UpdateStructVer1(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1

            m_structCurtainSetup = m_listStructCurtainSetup(i)
            ' Removing the record and inserting it again at the same index keeps the list's count
            ' and row order unchanged across the loop.
            m_listStructCurtainSetup.RemoveAt(i)

            UpdateStructWithChaneData(m_structCurtainSetup.mStructCurtainData, dg_table, dg_display, i)

            ' Assigning grid values to the Short fields relies on implicit conversion, so a value
            ' that cannot convert to Short throws here.
            m_structCurtainSetup.mOpenTime = dg_table(i, 3)
            m_structCurtainSetup.mCloseTime = dg_table(i, 4)

            m_listStructCurtainSetup.Insert(i, m_structCurtainSetup)

        Next

    End Sub
    Public Sub UpdateStructVer2(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1

            m_structCurtainSetup = m_listStructCurtainSetup(i)
            m_listStructCurtainSetup.RemoveAt(i)

            UpdateStructWithChaneData(m_structCurtainSetup.mStructCurtainData, dg_table, dg_display, i)

            m_structCurtainSetup.mOpenTime = dg_table(i, 3)
            m_structCurtainSetup.mCloseTime = dg_table(i, 4)

            If PlatinumType <> PlatinumModels.PP_Platinum Then
                ' On PP_Platinum the record's wind direction is left as it was, since no grid
                ' column carries it.
                CType(m_structCurtainSetup, structCurtainSetup_Ver2).mWindDir = dg_table(i, 5)
            End If

            m_listStructCurtainSetup.Insert(i, m_structCurtainSetup)

        Next

    End Sub
    Public Sub UpdateStructVer3(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1

            m_structCurtainSetup = m_listStructCurtainSetup(i)
            m_listStructCurtainSetup.RemoveAt(i)

            UpdateStructWithChaneData(m_structCurtainSetup.mStructCurtainData, dg_table, dg_display, i)

            m_structCurtainSetup.mOpenTime = dg_table(i, 3)
            m_structCurtainSetup.mCloseTime = dg_table(i, 4)

            If PlatinumType <> PlatinumModels.PP_Platinum Then
                CType(m_structCurtainSetup, structCurtainSetup_Ver2).mWindDir = dg_table(i, 5)
                ' StopFan is read from dg_display rather than dg_table, because the table cell
                ' holds the Yes/No text that ConvertDataFromStructureToDataTableVer3 wrote there.
                CType(m_structCurtainSetup, structCurtainSetup_Ver3).StopFan = dg_display(i, 6)
            Else
                ' On PP_Platinum, StopFan sits in column 5 because there is no wind column.
                CType(m_structCurtainSetup, structCurtainSetup_Ver3).StopFan = dg_display(i, 5)
            End If

            m_listStructCurtainSetup.Insert(i, m_structCurtainSetup)

        Next

    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0
        Dim new_value As Object = dg_table(row_num, col_num)
        ' The slave device number column, read here for the row's current assignment.
        Dim value As Object = dg_table(row_num, 2)
        ' Master names are matched by substring further down, for example a name containing Attic.
        Dim master_name As String = dg_table(row_num, 0)


        Select Case col_num
            Case 1
                ' Column 1 is the slave device selection combo. It is handled separately and skips
                ' all numeric checks.
                ValidateSlaveComboSelection(row_num, col_num, dg_table)
                Exit Sub
            ' Column 5 is range-checked as wind direction only for versions 2 and 3 without PP_Platinum.
            ' In every other case, a row whose master name contains Vent or Attic gets its old
            ' value back, and no range check runs.
            Case 5
                If (Table_Version = 2 Or Table_Version = 3) And PlatinumType <> PlatinumModels.PP_Platinum Then
                    Exit Select
                End If

                If master_name.Contains("Vent") Or master_name.Contains("Attic") Then
                    dg_table(row_num, 5) = help_array(row_num, 5)
                End If
                Exit Sub

            ' Column 6 exists as StopFan only in version 3 without PP_Platinum. There, a row whose
            ' master name contains Vent or Attic gets its old value back and no range check runs.
            ' In every other case the code falls through to the generic checks below.
            Case 6
                If Not (Table_Version = 3 And PlatinumType <> PlatinumModels.PP_Platinum) Then
                    Exit Select
                End If

                If master_name.Contains("Vent") Or master_name.Contains("Attic") Then
                    dg_table(row_num, 6) = help_array(row_num, 6)
                End If
                Exit Sub

        End Select

        ' Clearing a cell is treated as cancelling the edit, so the last accepted value comes
        ' back.
        If new_value.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Both checks are evaluated, because Or does not short-circuit. Failing either one
        ' restores the last accepted value.
        If CheckMinus(new_value) = False Or IsNumeric(new_value) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case col_num
            Case 2

                min = 0
                ' The upper bound for a device number is the number of analog input devices the
                ' group allows.
                max = m_objDevicesGroupsManager.MaxDevicesInGroup(m_strSlaveDeviceGroupName, TypeOfIO.kindAI)

                ' A number already held by any row is refused, and this includes the number this
                ' row already holds.
                If m_listintSelecteSelaveDeviceNumbers.Contains(new_value) Then
                    MsgBox(m_strSlaveDeviceGroupName & " device is already assign")
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                Else
                    ' The number must belong to a device that exists in the analog input table.
                    If m_listExistSlaveDevicesNumber.Contains(new_value) = False Then
                        MsgBox("Device is not Defined in Analog Input Table")
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                        Exit Sub
                    End If

                    m_listintSelecteSelaveDeviceNumbers.Add(new_value)
                    m_listAvailbleSlaveDevicesNumber.Remove(new_value)

                    ' Switching from an old nonzero number returns that number to the free pool.
                    ' For example, changing a row from 2 to 4 marks 4 as taken and 2 as free
                    ' again. A row that previously had 0 releases nothing.
                    If help_array(row_num, col_num) <> 0 And help_array(row_num, col_num) <> new_value Then
                        m_listAvailbleSlaveDevicesNumber.Add(help_array(row_num, col_num))
                        m_listintSelecteSelaveDeviceNumbers.Remove(help_array(row_num, col_num))
                    End If
                End If
            Case 5
                min = 0
                ' Reached for column 5 only when it holds the wind direction, that is, in version
                ' 2 or 3 without PP_Platinum.
                max = 359
            Case Else
                ' Open and close times, and any column not handled above, accept values from 0 to
                ' 999.
                min = 0
                max = 999

        End Select

        If CheckMinMaxValue(new_value, min, max) = False Then
            ShowMinMaxMsg(Language.Item("PP_Message5"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            ' Only a value that passes every check becomes the new last accepted value used for
            ' later reverts.
            help_array(row_num, col_num) = new_value
        End If

    End Sub
    Private Sub ValidateSlaveComboSelection(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim new_value As Object = dg_table(row_num, col_num)
        Dim slave_value As Object = dg_table(row_num, 2)

        ' Selecting a device gives the row a number only if it has none yet. If the row already
        ' holds a nonzero number, nothing changes.
        If SlaveSelected(new_value) Then
            If slave_value = 0 Then
                If m_listAvailbleSlaveDevicesNumber.Count = 0 Then
                    ' With no free numbers left, the selection is refused, an error names the
                    ' slave group, and the combo reverts.
                    MessageBox.Show(Language.Item("NO_FREE_NUMBER_AVAILABLE").ToString.Replace("#", m_strSlaveDeviceGroupDisplayName), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                Else
                    ' The first free number is taken. Column 2 and help_array both receive it, so
                    ' a later revert of that cell keeps it.
                    dg_table(row_num, 2) = m_listAvailbleSlaveDevicesNumber(0)
                    help_array(row_num, 2) = m_listAvailbleSlaveDevicesNumber(0)
                    help_array(row_num, 1) = m_strSlaveDeviceGroupDisplayName
                    m_listintSelecteSelaveDeviceNumbers.Add(m_listAvailbleSlaveDevicesNumber(0))
                    ' col_num is 1 here, so col_num + 1 is column 2, which now holds the number
                    ' assigned just above. That number is removed from the free pool.
                    m_listAvailbleSlaveDevicesNumber.Remove(dg_table(row_num, col_num + 1))
                End If
            End If
        Else
            ' A number is released only when the row was previously selected and actually held a
            ' nonzero number. The cell is zeroed and the combo's stored value becomes NONE_STRING.
            If SlaveSelected(help_array(row_num, col_num)) And slave_value <> 0 Then
                m_listintSelecteSelaveDeviceNumbers.Remove(slave_value)
                m_listAvailbleSlaveDevicesNumber.Add(slave_value)
                dg_table(row_num, 2) = 0
                help_array(row_num, 2) = 0
                help_array(row_num, col_num) = NONE_STRING
            End If
        End If

    End Sub

End Class
