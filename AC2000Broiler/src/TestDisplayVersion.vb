''' <summary>
''' Table of command 1 that converts seven bytes and shows one row with no column headers: a
''' translated label in the first cell and a version string in the second. All work happens only
''' when Table_Version is 0. Bytes 3, 4 and 5 make up the string. The other bytes are read but not
''' displayed.
''' </summary>
Public Class TestDisplayVersion

    Inherits SolnoLio.cAC2000Table

    ''' <summary>
    ''' Upper bound 6 gives seven bytes, indexes 0 to 6.
    ''' </summary>
    Private cVersion(6) As Byte

    Public Sub New()
        m_intTableCommandID = 1
        _ShowColumnsHeader = False
        m_boolRefreshTable = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 0 Then CopyDataVer1(data_direction)
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        ' Any conversion error is discarded. Bytes converted before the failure keep their new
        ' values, and the rest keep their earlier ones.
        Try
            Dim len As Integer = 1

            Dim index As Integer

            For index = 0 To 6
                DalnoMex.Utilities.ElementConverter(conv_buf, cVersion(index), data_direction, len, IsBigEndian)
            Next

        Catch ex As Exception

        End Try


    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' For versions other than 0 the function returns False.
        If Table_Version = 0 Then Return DisplayDataGridVer1(dg_display)
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version = 0 Then UpdateDataGridVer1(dg_table)


    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        dg_table(0, 0, -1) = LangCollection("Ac2_Version_Row0")

        ' Major number as is, then minor and revision padded to two digits; bytes 2, 5 and 12 give
        ' "2.05r12".
        dg_table(0, 1, -1) = CStr(cVersion(3)) & "." & Format(cVersion(4), "00") & "r" & Format(cVersion(5), "00")


    End Sub


End Class
