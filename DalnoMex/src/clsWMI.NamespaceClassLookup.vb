' Finds a class in the namespace's class list by exact name, then reads or replaces that class's
' property names. ClassProperties finds the class through Item; for an absent class the getter
' returns Nothing and the setter does nothing.
Partial Public Class clsWMI
    Partial Private Structure WMI_NameSpace
        ''' <summary>Index of the class in NamespaceClasses, -1 when the namespace lacks it.</summary>
        Default Public ReadOnly Property Item(ClassName As String) As Integer
            Get
                If NamespaceClasses Is Nothing Then Return -1
                ' If several classes share a name, the first one's index is returned.
                Return NamespaceClasses.FindIndex(Function(c) c.WMI_ClassName = ClassName)
            End Get
        End Property

        Public Property ClassProperties(ClassName As String) As String()
            Get
                Dim i As Integer = Me(ClassName)
                If i < 0 Then Return Nothing
                Return NamespaceClasses(i).WMI_ClassProperties.ToArray
            End Get
            Set(value As String())
                Dim i As Integer = Me(ClassName)
                If i < 0 Then Exit Property
                NamespaceClasses(i).WMI_ClassProperties.Clear()
                NamespaceClasses(i).WMI_ClassProperties.AddRange(value)
            End Set
        End Property
    End Structure
End Class
