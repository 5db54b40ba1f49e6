' Keeps one byte per stir fan whose low five bits mark programs A to E, and shows them as a grid
' with a fan number column and five checkbox columns. CopyDataForReceive reads one byte per device
' counted by MaxDevicesInGroup for StirFan outputs, and CopyDataForTransmit writes the list back
' in the same order. ConvertDataFromStructureToDataTable splits each byte into the checkbox
' columns, and UpdateStruct packs the edited checkboxes back into bytes. InitializeTable must run
' before SetRowsAndColsNum, because the row count comes from the fan count it reads.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports DalnoMex

Public Class StirFanProgram
    Inherits cPlatinumProTable

    Protected m_listIntStirFanProgram As New List(Of Byte)
    Protected m_intTotalStirFans As Byte

    Public Sub New()

        Me.m_intTableCommandID = 61

        Me._ShowColumnsHeader = True

        Me.enable_send_to = True

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, _
                                         Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Me.m_intTotalStirFans = CType(Me.m_objDevicesGroupsManager.MaxDevicesInGroup("StirFan", TypeOfIO.Output), Byte)

    End Sub

    Protected Overrides Sub CopyDataForReceive()

        Dim ByteWithBits As Byte
        Dim index_rel_to_start As Integer = 1


        Me.m_listIntStirFanProgram.Clear()

        ' One byte per stir fan, appended in order, so list index i is grid row i.
        For i As Integer = 0 To Me.m_objDevicesGroupsManager.MaxDevicesInGroup("StirFan", TypeOfIO.Output) - 1 Step 1

            Utilities.ElementConverterA(Me.conv_buf, ByteWithBits, DataDirection.FROM_CONTROLLER, index_rel_to_start)
            Me.m_listIntStirFanProgram.Add(ByteWithBits)

        Next i

    End Sub

    Protected Overrides Sub CopyDataForTransmit()

        Dim ByteWithBits As Byte
        Dim index_rel_to_start As Integer = 1


        For i As Integer = 0 To Me.m_objDevicesGroupsManager.MaxDevicesInGroup("StirFan", TypeOfIO.Output) - 1 Step 1

            ' Expects the list filled by a prior receive; an empty list throws here.
            ByteWithBits = Me.m_listIntStirFanProgram.Item(i)
            Utilities.ElementConverterA(Me.conv_buf, ByteWithBits, DataDirection.TO_CONTROLLER, index_rel_to_start)


        Next i

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Dim g As Integer


        ' Six headers for the six columns set in SetRowsAndColsNum.
        Dim heads As New List(Of String)(New String() {Language.Item("PP_StirFanNumber"), "-A-", "-B-", "-C-", "-D-", "-E-"})


        For g = 0 To Me.m_intTableTotalColumns - 1

            dg_display.TheDataGrid.Columns(g).HeaderText = heads.Item(g)

            If g > 0 Then

                ' Columns 1 to 5 show checkboxes; column 0 is the read-only fan number.
                dg_display.ColumnPresentation(g) = New DataGridViewCheckBoxCell()

            End If

            dg_display.ColumnAlignment(g) = DataGridViewContentAlignment.MiddleCenter

        Next g

        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' One row per stir fan, as m_listIntStirFanProgram holds them.
        Me.m_intTableTotalColumns = 6
        Me.m_intTableTotalRows = Me.m_intTotalStirFans

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Dim i As Integer

        For i = 0 To Me.m_intTableTotalRows - 1 Step 1

            ' Each program column gets its masked bit value rather than 1, e.g. byte 5 gives A =
            ' 1, B = 0, C = 4, D = 0, E = 0; any nonzero value reads as set.
            dg_table.AddData(i + 1, i, 0)
            dg_table.AddData((Me.m_listIntStirFanProgram.Item(i) And 1), i, 1)
            dg_table.AddData((Me.m_listIntStirFanProgram.Item(i) And 2), i, 2)
            dg_table.AddData((Me.m_listIntStirFanProgram.Item(i) And 4), i, 3)
            dg_table.AddData((Me.m_listIntStirFanProgram.Item(i) And 8), i, 4)
            dg_table.AddData((Me.m_listIntStirFanProgram.Item(i) And 16), i, 5)

        Next i

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Dim j As Integer
        Dim i As Integer
        Dim val As Byte
        Dim v As Integer

        Dim s(4) As String


        ' Rereads the table from the controller first, so the list matches it before the edited
        ' rows replace their bytes.
        Me.ReadData(CByte(Me.m_intControllerID), 0US)
        Me.CopyData(DataDirection.FROM_CONTROLLER)

        For j = 0 To Me.m_intTableTotalRows - 1 Step 1

            val = 0
            v = 1

            ' v doubles per column (1, 2, 4, 8, 16), so column i sets bit i - 1 and bits above the
            ' fifth end up clear. Example: A and C checked give 1 Or 4 = 5.
            For i = 1 To 5 Step 1

                ' A cell counts as set unless its text is False or 0, so both checked boxes and
                ' masked values such as 4 count.
                If dg_table.Data(j, i) <> "False" And dg_table.Data(j, i) <> "0" Then

                    val = CByte((val Or v))

                End If

                v = v * 2

            Next i


            Me.m_listIntStirFanProgram.Item(j) = val

        Next j

    End Sub

End Class
