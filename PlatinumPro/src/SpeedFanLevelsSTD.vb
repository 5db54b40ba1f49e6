''' <summary>
''' Holds a minimum and maximum speed level for each variable-speed tunnel and exhaust fan,
''' exchanged with the controller as table command 160. InitializeTable counts the fans on
''' analog-output and virtual cards, and SetRowsAndColsNum sizes the grid from that count, so
''' initialization must come first. CopyDataForReceive decodes conv_buf into the record list, and
''' ConvertDataFromStructureToDataTable shows the list as fan name, minimum and maximum.
''' ValueValidation checks each edit against help_array, then UpdateStruct writes the grid back into
''' the list that CopyDataForTransmit encodes.
''' </summary>
Public Class SpeedFanLevelsSTD
    Inherits cPlatinumProTable

#Region "STRUCTURES"

    ''' <summary>
    ''' One record per fan: a 4-byte fan code followed by two 2-byte levels, which adds up to the
    ''' 8-byte m_intRecordSize set in InitializeTable.
    ''' </summary>
    Private Structure SpeedLevelSTDStruct
        Public FanCode As UInt32
        Public Minimum As Int16
        Public Maximum As Int16
    End Structure
#End Region

    Dim m_listObjSpeedFanLevels As New List(Of SpeedLevelSTDStruct)
    ''' <summary>
    ''' Scratch record reused by several methods; since it is a structure, changing it does not
    ''' change the list entry until it is put back.
    ''' </summary>
    Dim m_objSpeedFanLevels As SpeedLevelSTDStruct
    Dim m_listStrColumnsHeaders As New List(Of String)
    ''' <summary>
    ''' Held as Byte, so the combined fan count must stay within 0 to 255.
    ''' </summary>
    Private m_intTotalSpeedFan As Byte
    Private m_intTotalSpeedFanAnalogOut As Byte
    Private m_intTotalSpeedFanVirtualCard As Byte


#Region "STATIC PARAMETERS"

    Public Sub New()
        ' Command 160 selects this table on the controller, and the record count is read from the
        ' controller rather than fixed here.
        m_intTableCommandID = 160
        Me._ShowColumnsHeader = True
        Me.enable_send_to = True
        Me.m_boolReadTableSizeFromController = True
    End Sub

#End Region


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        'Record size
        m_intRecordSize = 4 + 2 + 2

        ' Only fans on analog-output and virtual cards get speed levels, e.g. 3 tunnel plus 2
        ' exhaust on analog cards and 1 virtual tunnel fan give 5 + 1 = 6 rows.
        m_intTotalSpeedFanAnalogOut = (m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.ANALOG_OUT) _
                                      + m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.ANALOG_OUT))

        m_intTotalSpeedFanVirtualCard = (m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.VIRTUAL) _
                                      + m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.VIRTUAL))

        m_intTotalSpeedFan = m_intTotalSpeedFanAnalogOut + m_intTotalSpeedFanVirtualCard

    End Sub


    Protected Overrides Sub CopyDataForReceive()

        ' Decoding starts at position 1 of conv_buf, matching the start used on transmit; index is
        ' not advanced in this method, so field placement depends on how ElementConverterA handles
        ' it.
        Dim index As Integer = 1
        Dim i As Integer
        Dim TmpInt As UInteger
        Try
            ' Cleared first so a repeated receive replaces the records instead of appending to
            ' them.
            m_listObjSpeedFanLevels.Clear()
            ' The record count comes from the locally counted fans, so with zero fans the list
            ' stays empty.
            For i = 0 To m_intTotalSpeedFan - 1
                m_objSpeedFanLevels = New SpeedLevelSTDStruct
                ' The fan code is read into an unsigned temporary and then copied into the record
                ' field.
                Utilities.ElementConverterA(conv_buf, TmpInt, DataDirection.copy_from_converted, index)
                m_objSpeedFanLevels.FanCode = TmpInt
                Utilities.ElementConverterA(conv_buf, m_objSpeedFanLevels.Minimum, DataDirection.copy_from_converted, index)
                Utilities.ElementConverterA(conv_buf, m_objSpeedFanLevels.Maximum, DataDirection.copy_from_converted, index)

                m_listObjSpeedFanLevels.Add(m_objSpeedFanLevels)

            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Protected Overrides Sub CopyDataForTransmit()

        Dim i As Integer
        Dim TmpInt As Integer
        Dim index As Integer = 1

        Try
            ' Sends every record currently in the list, whether it came from the last receive or
            ' from grid edits.
            For i = 0 To m_listObjSpeedFanLevels.Count - 1
                m_objSpeedFanLevels = m_listObjSpeedFanLevels(i)

                TmpInt = m_objSpeedFanLevels.FanCode
                Utilities.ElementConverterA(conv_buf, TmpInt, DataDirection.copy_to_converted, index)
                Utilities.ElementConverterA(conv_buf, m_objSpeedFanLevels.Minimum, DataDirection.copy_to_converted, index)
                Utilities.ElementConverterA(conv_buf, m_objSpeedFanLevels.Maximum, DataDirection.copy_to_converted, index)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim tmpint As Int16

        Try

            'Setup table for display
            For tmpint = 0 To m_intTableTotalColumns - 1
                ' Header text keys are built by appending the column number, e.g. column 2 uses
                ' "PP_STD_Var_Speed_Setting2".
                dg_display.TheDataGrid.Columns(tmpint).HeaderText = Language("PP_STD_Var_Speed_Setting" & tmpint)
            Next

            ' Column 0 holds the fan name and is read-only; the level columns are centered and
            ' shown as whole numbers.
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.TheDataGrid.Columns(0).ReadOnly = True

            For tmpint = 1 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(tmpint) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnFormat(tmpint) = "{0:0}"
            Next tmpint

            dg_display.TheDataGrid.Visible = True

            Return True

        Catch ex As Exception
            ' Any failure while setting up the grid is reported as False instead of being thrown.
            Return False

        End Try
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' One row per counted fan and three fixed columns: name, minimum and maximum.
        m_intTableTotalRows = m_intTotalSpeedFan
        m_intTableTotalColumns = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim rowIndex As Integer
        Dim i As Integer
        ' Running row index across the four group loops, so each group's rows follow the previous
        ' group's rows.
        Dim minPrev As Integer = 0


        Try

            ''''''' Tunnel Fan
            For i = 0 To m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.ANALOG_OUT) - 1
                ' In the first group the row equals i, so i is used directly; the label is the
                ' group display name plus the device number, both derived from the record's
                ' FanCode.
                dg_table(i, 0) = m_objDevicesGroupsManager.GroupNameForDisplay(m_listObjSpeedFanLevels(i).FanCode) & " " & m_objDevicesGroupsManager.DeviceNumber(m_listObjSpeedFanLevels(i).FanCode)
                minPrev += 1

            Next

            ''''''' Exhaust Fan
            For i = 0 To m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.ANALOG_OUT) - 1
                dg_table(minPrev, 0) = m_objDevicesGroupsManager.GroupNameForDisplay(m_listObjSpeedFanLevels(minPrev).FanCode) & " " & m_objDevicesGroupsManager.DeviceNumber(m_listObjSpeedFanLevels(minPrev).FanCode)
                minPrev += 1
            Next

            ''''''' Tunnel Fan
            For i = 0 To m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", CARD_KIND.VIRTUAL) - 1
                dg_table(minPrev, 0) = m_objDevicesGroupsManager.GroupNameForDisplay(m_listObjSpeedFanLevels(minPrev).FanCode) & " " & m_objDevicesGroupsManager.DeviceNumber(m_listObjSpeedFanLevels(minPrev).FanCode)
                minPrev += 1
            Next

            ''''''' Exhaust Fan
            For i = 0 To m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", CARD_KIND.VIRTUAL) - 1
                dg_table(minPrev, 0) = m_objDevicesGroupsManager.GroupNameForDisplay(m_listObjSpeedFanLevels(minPrev).FanCode) & " " & m_objDevicesGroupsManager.DeviceNumber(m_listObjSpeedFanLevels(minPrev).FanCode)
                minPrev += 1
            Next


            ' The level columns are filled for every row, separate from the name loops.
            For rowIndex = 0 To m_intTableTotalRows - 1
                dg_table(rowIndex, 1) = m_listObjSpeedFanLevels(rowIndex).Minimum
                dg_table(rowIndex, 2) = m_listObjSpeedFanLevels(rowIndex).Maximum
            Next

            ' ValueValidation restores rejected cells from help_array, so it is brought in line
            ' with the freshly loaded table.
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim rowIndex As Integer
        Try

            ' FanCode is kept as is; only the two level columns are copied back from the grid.
            For rowIndex = 0 To m_intTableTotalRows - 1
                'First remove the recoridn at the custom index and then copy it again. (otherwise the set method won't trigger)
                m_objSpeedFanLevels = m_listObjSpeedFanLevels(rowIndex)
                m_listObjSpeedFanLevels.RemoveAt(rowIndex)
                m_objSpeedFanLevels.Minimum = dg_table(rowIndex, 1)
                m_objSpeedFanLevels.Maximum = dg_table(rowIndex, 2)
                m_listObjSpeedFanLevels.Insert(rowIndex, m_objSpeedFanLevels)

            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        'Range Validation: 
        Dim min_valid As Object = 0
        Dim max_valid As Object = 0
        Dim value As Object = dg_table(row_num, col_num)


        ' The name column is read-only, so there is nothing to check.
        If col_num = 0 Then 'Fixed cell no need to validate
            Exit Sub
        End If

        Select Case col_num
            ' The minimum must be 0 to 100; if it rises above the maximum, the maximum is raised
            ' to match, e.g. minimum 70 with maximum 50 sets the maximum to 70 in both the grid
            ' and help_array.
            Case 1
                min_valid = CInt(0)
                max_valid = CInt(100)
                If (Utilities.CheckMinMaxValue(value, min_valid, max_valid)) Then
                    help_array(row_num, col_num) = value
                    If Val(value) > Val(dg_table(row_num, col_num + 1)) Then
                        dg_table(row_num, col_num + 1) = Val(value)
                        help_array(row_num, col_num + 1) = Val(dg_table(row_num, col_num + 1))
                    End If
                Else
                    Utilities.ShowMinMaxMsg(Language("PP_Message5"), min_valid, max_valid)

                    ' A rejected value is replaced with the last accepted value for that cell.
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                End If
            Case 2
                ' The maximum's lower bound is the row's current minimum, so a minimum of 40
                ' allows a maximum from 40 to 100.
                min_valid = Val(dg_table(row_num, col_num - 1))
                max_valid = CInt(100)
                If (Utilities.CheckMinMaxValue(value, min_valid, max_valid)) Then
                    help_array(row_num, col_num) = value
                Else
                    Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_valid, max_valid)

                    dg_table(row_num, col_num) = help_array(row_num, col_num)

                End If
        End Select
    End Sub

End Class
