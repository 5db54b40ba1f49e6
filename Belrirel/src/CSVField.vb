''' <summary>
''' Marks a table structure field as a column of the table's CSV form; the number is the field's
''' value in that form (CSVfield(0) for a field the controller fills). CSVFieldIgnore marks a
''' padding byte that has no column.
''' </summary>
<AttributeUsage(AttributeTargets.Field)>
Public Class CSVfield
    Inherits Attribute

    Private m_intValue As Integer

    Public Sub New(ByVal value As Integer)
        m_intValue = value
    End Sub

    Public ReadOnly Property Value() As Integer
        Get
            Return m_intValue
        End Get
    End Property
End Class

<AttributeUsage(AttributeTargets.Field)>
Public Class CSVFieldIgnore
    Inherits Attribute
End Class
