' Orders objects either as whole values or by one public field named in the constructor, read
' through reflection. Nothing sorts before any object. The two values are compared with late-bound
' > and <, so they must be types that those operators support.
Imports System.Collections.Generic
Imports System.Reflection

Public Class object_comparer
    Implements IComparer(Of Object)

    Dim compered_member As String
    Public Sub New()
        compered_member = ""
    End Sub
    Public Sub New(ByVal comper_member As String)
        compered_member = comper_member
    End Sub
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.Generic.IComparer(Of Object).Compare
        Dim x_val As Object = Nothing, y_val As Object = Nothing
        If y Is Nothing And x Is Nothing Then
            Return 0
        End If
        If y Is Nothing Then
            Return 1
        End If
        If x Is Nothing Then
            Return -1
        End If
        ' Fields are looked up separately on each object's type, so x and y may differ in type. A
        ' missing field leaves that value Nothing, and the lookup is skipped entirely when y's
        ' type has no public fields.
        If compered_member <> "" Then
            If y.GetType.GetFields.Length > 0 Then
                Dim y_objtype As Type = y.GetType
                Dim x_objtype As Type = x.GetType
                Dim Members() As FieldInfo
                Dim mem As FieldInfo
                Members = y_objtype.GetFields()
                For Each mem In Members
                    If mem.Name = compered_member Then y_val = mem.GetValue(y)
                Next
                Members = x_objtype.GetFields()
                For Each mem In Members
                    If mem.Name = compered_member Then x_val = mem.GetValue(x)
                Next
            End If
        Else
            x_val = x
            y_val = y
        End If
        If x_val > y_val Then
            Return 1
        End If
        If x_val < y_val Then
            Return -1
        End If
        Return 0
    End Function


End Class
