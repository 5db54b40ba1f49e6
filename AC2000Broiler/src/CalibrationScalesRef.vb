' Holds two UInt16 scale reference values, moved through the conversion buffer for version 1 or
' lower, and charts a copy of its grid. CalibrationScalesFactor reads and writes the same array
' directly through the public ScaleRef_Struct field.
Imports SolnoLio
Imports DalnoMex

Public Class CalibrationScalesRef
    Inherits cAC2000Table

#Region "Declarations"
    Public ScaleRef_Struct As ScalesRefstruct
#End Region

#Region "Constructor"

    Public Sub New()
        m_intTableCommandID = AC_PCCommands.ScalesCalibrationVoltage
        ' Init must run before CopyData, because the array is Nothing until it is sized.
        ScaleRef_Struct.Init()
    End Sub

#End Region

#Region "Copy Data"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version <= 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim bit_index As Integer = 1

        With ScaleRef_Struct
            ' The loop length follows the array size set in Init.
            For i As Integer = 0 To .Scale_Ref.Length - 1
                Utilities.ElementConverter(conv_buf, .Scale_Ref(i), data_direction, bit_index, IsBigEndian)
            Next

        End With

    End Sub

#End Region

#Region "Chart"
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim dt As New DataTable

        dt = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(dt, form_title, file_path, TableCaption, 34, 0)

        m_objChart.Language = DirectCast(LangCollection, MyCol)
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True

        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function
#End Region

#Region "Data Structure"
    Public Structure ScalesRefstruct

        Dim Scale_Ref() As UInt16

        Public Sub Init()
            ' An upper bound of 1 gives two elements, matching the two rows that
            ' CalibrationScalesFactor loops over.
            ReDim Scale_Ref(1)

        End Sub

    End Structure
#End Region

End Class
