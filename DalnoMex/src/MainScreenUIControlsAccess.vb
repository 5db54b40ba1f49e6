''' <summary>
''' Pairs a control name and a field name with an untyped value.
''' </summary>
Public Structure MainScreenUIControlsAccess
    Dim ControlName As String
    Dim ControlFieldName As String
    Dim value As Object
End Structure
