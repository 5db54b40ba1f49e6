' Holds eight fixed 18-byte text slots and moves them between the raw buffer, an eight-row grid
' and back again. CopyData fills or empties the byte array from conv_buf.
' ConvertDataFromStructureToDataTable turns each slot into a trimmed string beside its row number.
' UpdateStruct writes the edited text back as space-padded bytes with a zero in the last position.
' SetRowsAndColsNum must run before the grid conversion, because its row loops use
' m_intTableTotalRows, and only table version 1 changes anything.
Option Explicit On
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex
''' <summary>
''' 7.7 P
''' </summary>
Public Class GoldPlug
Inherits cTable

    Public Sub New()
        m_intTableCommandID = 122
        _ShowColumnsHeader = True
        m_strTableName = ""
    End Sub

#Region "Structure"
    ''' <summary>
    ''' Eight rows of 18 bytes each; bytes 0 to 16 carry characters and byte 17 is written as 0 by
    ''' UpdateStructVer1.
    ''' </summary>
    Private gold_plug(7, 17) As Byte
#End Region

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Me.Table_Version
            Case 1
                Me.CopyDataVer1(data_direction)
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' ind starts at 1 and is shared by every call, so the row-major loop puts row 0's 18 bytes
    ''' first, then row 1's, 144 bytes in all.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim ind As Integer
        ind = 1
        For i As Integer = 0 To 7
            For t As Integer = 0 To 17
                ElementConverterA(conv_buf, gold_plug(i, t), data_direction, ind)
            Next t
        Next i
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return Me.DisplayDataGridVer1(dg_display)
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = Me.Language("PPE_Interface0")
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(1).HeaderText = Me.Language("PPE_Interface1")
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        Return True

    End Function
    Public Overrides Sub SetRowsAndColsNum()
        Select Case Me.Table_Version
            Case 1
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 8
            Case Else
        End Select
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Select Case Me.Table_Version
            Case 1
                Me.UpdateDataGridVer1(dg_table)
            Case Else
        End Select

    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim str(7) As String
        ' Column 0 shows the 1-based slot number, so rows 0 to 7 read 1 to 8.
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = i + 1
        Next

        For i As Integer = 0 To 7
            str(i) = ""
            ' Only bytes 0 to 16 become text and byte 17 is skipped; bytes 65, 66 followed by
            ' fifteen 32s show as "AB" after Trim.
            For t As Integer = 0 To 16
                str(i) = str(i) & Chr(gold_plug(i, t))
            Next t
        Next i

        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 1) = Trim(str(i))
        Next i

        Me.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


        Select Case Me.Table_Version
            Case 1
                Me.UpdateStructVer1(dg_table, dg_display)
            Case Else
        End Select

    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        For i As Integer = 0 To 7
            For t As Integer = 0 To 17

                ' Every row ends with a 0 byte whatever text was entered.
                If t = 17 Then
                    gold_plug(i, t) = 0
                Else
                    ' Mid returns an empty string past the end of the text, so short entries are
                    ' padded with 32: "AB" becomes 65, 66 and fifteen 32s, and any characters
                    ' after the 17th are dropped.
                    If Mid(dg_table(i, 1), t + 1, 1) = "" Then
                        gold_plug(i, t) = 32
                    Else
                        gold_plug(i, t) = Asc(Mid(dg_table(i, 1), t + 1, 1))
                    End If
                End If
            Next t
        Next i
      
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case Me.Table_Version
            Case 1
                ValueValidationVer1(row_num, col_num, dg_table)
            Case Else

        End Select
    End Sub
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub


End Class
