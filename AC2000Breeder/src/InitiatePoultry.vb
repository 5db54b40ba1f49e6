''' <summary>
''' Holds the initial female and male bird counts and moves them between these fields and the base
''' class's conv_buf. The constructor sets table command 24. CopyData passes each count to
''' ElementConverter with the given direction and the IsBigEndian flag, placing female at offset 1
''' and male at offset 5, four bytes apart, which is one Integer each.
''' </summary>
Public Class InitiatePoultry
    Inherits SolnoLio.cEmptyTable

    Private m_InitiateMalePoultry As Integer
    Private m_InitiateFemalePoultry As Integer

    Sub New()
        m_intTableCommandID = 24
    End Sub
    Public Property InitMalePoultry() As Integer
        Get
            Return m_InitiateMalePoultry
        End Get
        Set(ByVal value As Integer)
            m_InitiateMalePoultry = value
        End Set
    End Property
    Public Property InitFemalePoultry() As Integer
        Get
            Return m_InitiateFemalePoultry
        End Get
        Set(ByVal value As Integer)
            m_InitiateFemalePoultry = value
        End Set
    End Property


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        DalnoMex.Utilities.ElementConverter(conv_buf, m_InitiateFemalePoultry, data_direction, 1, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, m_InitiateMalePoultry, data_direction, 5, IsBigEndian)

    End Sub
End Class
