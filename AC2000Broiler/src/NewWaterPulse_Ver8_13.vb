' Holds one Single pulse value, converted through ElementConverter in CopyData and exposed
' read-only as WaterPulse, for the table with command ID 27.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class NewWaterPulse_Ver8_13
    Inherits cEmptyTable

    Private m_intWaterPulse As Single

    Public Sub New()
        MyBase.New()
        Me.m_intTableCommandID = 27
        Me.m_strTableName = "NewWaterPulse"
    End Sub

    Public ReadOnly Property WaterPulse() As Single
        Get
            Return Me.m_intWaterPulse
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim ref_size As Integer = 1
        ' One element is converted straight into the field that WaterPulse returns.
        ElementConverter(conv_buf, m_intWaterPulse, data_direction, ref_size, IsBigEndian)
    End Sub

End Class
