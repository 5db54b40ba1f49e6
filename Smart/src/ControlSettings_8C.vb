' Sets up a smart table with command ID 35, hidden column headers, send-to enabled and a record
' size of 1, and copies data through CopyDataVer5 only when the table version is 5.
Partial Public Class ControlSettings_8C
    Inherits SolnoLio.cSmartTable

#Region "Structures"

    Private m_structSettings_8 As Settings_8_Struct

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 35
        _ShowColumnsHeader = False
        Me.enable_send_to = True
        m_intRecordSize = 1

    End Sub

    Private m_dgt As DalnoMex.datagridTable

    Protected header_rows() As Byte
    Protected header_rows_list As New List(Of Integer)
    Protected combo_rows As New List(Of Object)

    Protected Decimal_rows As New List(Of Object)
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' For any other Table_Version this override does nothing, so no data is copied in either
        ' direction.
        If Table_Version = 5 Then
            CopyDataVer5(data_direction)
        End If
    End Sub

#End Region

End Class
