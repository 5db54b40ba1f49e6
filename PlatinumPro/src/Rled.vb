' Edits a ten-row table that assigns one light dimmer output device, or none, to each row.
' InitializeTable builds the list of dimmer names and the set of dimmers not reported as
' connected. CopyData moves row-to-device IDs between the conversion buffer and a row-keyed
' dictionary, and ConvertDataFromStructureToDataTable shows those IDs as names. ValueValidation
' turns an edited name back into a device ID and accepts it only when that dimmer was free at
' initialization and sits in no other row; otherwise it restores the cell from help_array.
' InitializeTable must run before data is read in, because it empties the dictionary that CopyData
' fills with Add.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports System.Windows.Forms

Public Class Rled : Inherits cPlatinumProTable


    ''' <summary>
    ''' Number of entries placed in each row's combo list: "NONE" plus the first nine dimmer names.
    ''' </summary>
    Private Const L_DIMMER_COMM As Byte = 10
    Private m_listIntLightDimmerID As New List(Of Integer)
    ''' <summary>
    ''' Working assignment keyed by row 0 to 9, with a device ID or NONE_DEVICE_ID as the value.
    ''' </summary>
    Private m_listIntLightDimmerIDNew As New Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' Dimmer IDs not reported as connected when InitializeTable ran; only these can be picked in
    ''' ValueValidation.
    ''' </summary>
    Private m_intAvalableLightDimmers As New List(Of Integer)
    ''' <summary>
    ''' Starts as a copy of the available list, and each display conversion appends every assigned
    ''' ID to it.
    ''' </summary>
    Private m_intAvalableLightDimmersCopy As New List(Of Integer)
    Private notAvalibleLightDimmersTemp As New Dictionary(Of Integer, Integer)

    Private Const COl_0 As Byte = 0
    Private Const COl_1 As Byte = 1

    ''' <summary>
    ''' Index 0 is "NONE" and index n is the name of dimmer device number n-1, so list position
    ''' matches displayed number.
    ''' </summary>
    Protected m_listStrRled As New List(Of String)
    Protected DimmerIDValue As New List(Of KeyValuePair(Of Integer, String))


    ''' <summary>
    ''' Maps box 0 to 9 to the card number that holds it, with 0 meaning no card.
    ''' </summary>
    Protected m_listRledCardBox As New Dictionary(Of Integer, Short)


    Public Sub New()
        m_intTableCommandID = 237
        m_boolReadTableSizeFromController = True
        _ShowColumnsHeader = False

    End Sub

    Public Property LightDimmers As List(Of Integer)
        Get
            Return m_listIntLightDimmerID
        End Get
        Set(ByVal value As List(Of Integer))
            m_listIntLightDimmerID = value
        End Set
    End Property


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_listIntLightDimmerID.Clear()
        m_listIntLightDimmerIDNew.Clear()
        m_intAvalableLightDimmers.Clear()

        m_listStrRled.Clear()
        m_listStrRled.Add("NONE")

        Dim card_pos As Byte

        ' Devices are numbered from 0, so loop index LD is one above DeviceNumber.
        Dim max_dev As Integer = m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Output)
        For LD As Integer = 0 + 1 To max_dev
            Dim wizard As DeviceID
            wizard.GroupID = m_objDevicesGroupsManager.GetGroupID("LightDimmer", TypeOfIO.Output)
            wizard.DeviceNumber = LD - 1
            wizard.IOType = DeviceIOType.Dimmer

            If m_objDevicesGroupsManager.IsDeviceConnected(wizard.DeviceID) = False Then
                m_intAvalableLightDimmers.Add(wizard.DeviceID)
            End If

            m_listStrRled.Add(m_objDevicesGroupsManager.GroupNameForDisplay(wizard.DeviceID) & " " & wizard.DeviceNumber + 1)

        Next

        notAvalibleLightDimmersTemp.Clear()
        m_intAvalableLightDimmersCopy.Clear()
        m_intAvalableLightDimmersCopy.AddRange(m_intAvalableLightDimmers)


        m_listRledCardBox.Clear()
        ' Every box is first set to 0, so boxes beyond the installed cards stay 0.
        For i_box As Integer = 0 To 9
            m_listRledCardBox.Add(i_box, 0)
        Next

        card_pos = 0
        ' Each card takes two consecutive boxes; for example, with 2 cards, boxes 0 and 1 map to
        ' 1, boxes 2 and 3 map to 2, and 4 to 9 stay 0.
        For i_card As Integer = 0 To m_objConfigurator.TotalRledsCard - 1
            m_listRledCardBox.Remove(card_pos)
            m_listRledCardBox.Remove(card_pos + 1)
            m_listRledCardBox.Add(card_pos, i_card + 1)
            m_listRledCardBox.Add(card_pos + 1, i_card + 1)
            card_pos += 2
        Next


    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Conversion starts at buffer position 1 for row 0.
        Dim data_pos As Integer = 1

        Dim i_temp As Integer
        Dim i_row As Byte
        For i_row = 0 To 9
            If data_direction = DataDirection.MiscToTable Then
                i_temp = m_listIntLightDimmerIDNew(i_row)

                Utilities.ElementConverterA(conv_buf, m_listIntLightDimmerIDNew(i_row), data_direction, data_pos)

            Else
                ' Dictionary.Add throws on a key that already exists, so this direction needs the
                ' dictionary emptied first, as InitializeTable does.
                Utilities.ElementConverterA(conv_buf, i_temp, data_direction, data_pos)

                m_listIntLightDimmerIDNew.Add(i_row, i_temp)

            End If

        Next


    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean


        dg_display.ColumnAlignment(COl_0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(COl_1) = DataGridViewContentAlignment.MiddleCenter


        dg_display.TheDataGrid.Columns(COl_0).ReadOnly = True
        dg_display.TheDataGrid.Columns(COl_1).ReadOnly = True

        Dim i_Row As Integer
        ' Assigned rows get a combo list built from the first L_DIMMER_COMM names, which needs at
        ' least nine dimmers in m_listStrRled; other rows get an empty combo cell.
        For i_Row = 0 To m_intTableTotalRows - 1

            If m_listIntLightDimmerIDNew(i_Row) <> NOT_CONNECTED_IO Then

                dg_display.CellPresentation(i_Row, COl_1) = New DataGridViewComboBoxCell

                Dim j As Integer = 0
                Do
                    dg_display.ComboCellList(i_Row, COl_1) = m_listStrRled(j)
                    j += 1
                Loop Until j = L_DIMMER_COMM

            Else
                dg_display.CellPresentation(i_Row, COl_1) = New DataGridViewComboBoxCell
            End If
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 10

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim str_temp As String
        ' Rebuilt on each conversion to hold the rows that currently have a dimmer.
        notAvalibleLightDimmersTemp.Clear()
        For i_row As Integer = 0 To 9

            dg_table.AddData(Language("LightDimmerRow" + CStr(i_row)).ToString, i_row, COl_0)

            If m_listIntLightDimmerIDNew(i_row) <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then

                Dim i_groupType As String = m_objDevicesGroupsManager.GroupNameForDisplay(m_listIntLightDimmerIDNew(i_row))
                Dim i_deviceNumber As Int16 = m_objDevicesGroupsManager.DeviceNumber(m_listIntLightDimmerIDNew(i_row))
                ' DeviceNumber is zero-based, so device 2 is shown as "... 3", matching the names
                ' in m_listStrRled.
                str_temp = i_groupType & " " & CStr(i_deviceNumber + 1)
                dg_table.AddData(str_temp, i_row, COl_1)

                notAvalibleLightDimmersTemp.Add(i_row, m_listIntLightDimmerIDNew(i_row))
                m_intAvalableLightDimmersCopy.Add(m_listIntLightDimmerIDNew(i_row))

            Else
                dg_table.AddData("NONE", i_row, COl_1)

            End If

        Next

        ' Snapshots the shown values into help_array, which ValueValidation uses to undo a
        ' rejected edit.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim str_tmp As Object = dg_table(row_num, col_num)
        Dim number As Object = 0

        If str_tmp = "NONE" Then

            m_listIntLightDimmerIDNew.Remove(row_num)
            m_listIntLightDimmerIDNew.Add(row_num, m_objDevicesGroupsManager.NONE_DEVICE_ID)
        Else


            ' Takes the text from character 13 on, so it relies on the name having a 12-character
            ' prefix such as "Light Dimmer". For example, "Light Dimmer 3" gives " 3", and the
            ' late-bound subtraction below gives DeviceNumber 2.
            number = Mid(CStr(str_tmp), Len("Light Dimmer "))

            Dim wizard As New DeviceID

            wizard.GroupID = m_objDevicesGroupsManager.GetGroupID("LightDimmer", TypeOfIO.Output)
            wizard.DeviceNumber = number - 1
            wizard.IOType = DeviceIOType.Dimmer

            ' A dimmer is accepted only if it was free at initialization and no other row already
            ' holds it; picking the row's current dimmer again passes, because that row is
            ' skipped.
            If m_intAvalableLightDimmers.Contains(wizard.DeviceID) AndAlso Not IsDimmerInOtherRow(wizard.DeviceID, row_num) Then
                m_listIntLightDimmerIDNew.Remove(row_num)
                m_listIntLightDimmerIDNew.Add(row_num, wizard.DeviceID)

            Else
                MsgBox(str_tmp & " device is already assign")
                ' Restores the last accepted value and returns early, so help_array keeps that
                ' value.
                dg_table(row_num, col_num) = help_array(row_num, col_num)

                Return
            End If

        End If

        ' Records the accepted value so a later rejected edit reverts to it.
        help_array(row_num, col_num) = dg_table(row_num, col_num)

    End Sub

    ''' <summary>
    ''' Looks for device_id under any row key other than row_num in the working assignment.
    ''' </summary>
    Private Function IsDimmerInOtherRow(ByVal device_id As Integer, ByVal row_num As Integer) As Boolean
        For Each kvp As KeyValuePair(Of Integer, Integer) In m_listIntLightDimmerIDNew
            If kvp.Key <> row_num AndAlso kvp.Value = device_id Then
                Return True
            End If
        Next
        Return False
    End Function


End Class
