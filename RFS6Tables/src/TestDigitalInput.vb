''' <summary>
''' Shows the state of two digital inputs, read under command 19, in a read-only grid of one row and
''' two columns. For version 1, CopyData unpacks two bytes from the buffer.
''' ConvertDataFromStructureToDataTable then turns each byte into the language entry "RFS_OP_CL"
''' followed by its value, one per column. Other versions neither transfer nor display data.
''' </summary>
Public Class TestDigitalInput
    Inherits SolnoLio.cRFS6Table
    Public Sub New()
        DigitalInput.Initialize()
        m_intTableCommandID = 19
        m_boolRefreshTable = True
    End Sub

    Private DigitalInput As TestDigital_Input_Struct

    Public Structure TestDigital_Input_Struct
        Public Digital_Input() As Byte
        Public Sub Initialize()
            ' Three slots are allocated, but only indices 0 and 1 are transferred and shown.
            ReDim Digital_Input(2)
        End Sub
    End Structure

    Private m_dgt As DalnoMex.datagridTable

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
        End Select
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer = 1
        DalnoMex.Utilities.ElementConverter(conv_buf, DigitalInput.Digital_Input(0), data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, DigitalInput.Digital_Input(1), data_direction, i, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim res As Boolean

        Select Case Table_Version
            Case 1
                res = DisplayDataGridVer1(dg_display)
            Case Else
                ' Unknown versions skip the header setup but still report success.
                res = True
        End Select

        Return res
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Integer
        For i = 0 To m_intTableTotalColumns - 1
            ' Header keys come straight from the column index, so column 0 uses
            ' "RFS_Digital_Input_Col0".
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("RFS_Digital_Input_Col" & i).ToString
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
        End Select
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        ' An input value of 1 shows the "RFS_OP_CL1" text.
        dg_table.AddData(Language("RFS_OP_CL" & DigitalInput.Digital_Input(0)), 0, 0)
        dg_table.AddData(Language("RFS_OP_CL" & DigitalInput.Digital_Input(1)), 0, 1)
    End Sub
End Class
