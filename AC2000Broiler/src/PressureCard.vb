' Reads one byte under command 73 telling whether a pressure card is present; Setup offers the Psi
' pressure unit only when it equals 1.
Imports DalnoMex
Imports SolnoLio

Public Class PressureCard
    Inherits cEmptyTable


    Dim Pressure As Byte

    Public Sub New()

        m_intTableCommandID = 73

    End Sub

    Public ReadOnly Property PressureCardExist As Byte
        Get
            Return Pressure
        End Get
    End Property

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ElementConverter(conv_buf, Pressure, data_direction, 1)
    End Sub
End Class
