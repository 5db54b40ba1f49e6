Partial Public Class SysVar
    ''' <summary>
    ''' Device type (single or multi head), handed on by the table preferences.
    ''' </summary>
    Protected m_enumRFS6Type As DalnoMex.RFS6_TYPES
    Public Property RFS6Type As DalnoMex.RFS6_TYPES
        Get
            Return m_enumRFS6Type
        End Get
        Set(ByVal value As DalnoMex.RFS6_TYPES)
            m_enumRFS6Type = value
        End Set
    End Property
End Class
