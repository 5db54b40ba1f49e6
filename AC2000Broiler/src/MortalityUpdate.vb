' Holds two counts, added mortality and added culls, as Shorts. CopyData packs them into, or reads
' them from, conv_buf, with no grid of their own.
Imports SolnoLio


Public Class MortalityUpdate
    Inherits cEmptyTable


    Private m_intAddedMortality As Short
    Private m_intAddedCulled As Short

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 68
    End Sub

    Public Property AddMortality() As Short
        Get
            Return m_intAddedMortality
        End Get
        Set(ByVal Value As Short)
            m_intAddedMortality = Value
        End Set
    End Property

    Public Property AddedCulled() As Short
        Get
            Return m_intAddedCulled
        End Get
        Set(ByVal Value As Short)
            m_intAddedCulled = Value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' Both Shorts share one pointer from index 1, mortality first and culls second.
        Dim ptr As Integer = 1

        DalnoMex.Utilities.ElementConverter(conv_buf, m_intAddedMortality, data_direction, ptr, Me.IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_intAddedCulled, data_direction, ptr, Me.IsBigEndian)

    End Sub

End Class
