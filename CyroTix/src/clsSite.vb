''' <summary>
''' The farm connected to: its connection type and one controller object per house found.
''' </summary>
Public Class clsSite

    Public CurrentConnectionType As Communication.TransportersType
    Public Controllers As New LinkedList(Of cController)
    ''' <summary>
    ''' The house whose main screen and tables are on show.
    ''' </summary>
    Public current_node As LinkedListNode(Of cController)
    ''' <summary>
    ''' Set when the password dialog closes without a match.
    ''' </summary>
    Public Password_Cancel As Boolean
    Public m_boolReloadConfig As Boolean

    ''' <summary>
    ''' A countdown for the site (clsApplicationTimers.StartCoundown): the alarm visual of the Platinum
    ''' house on show cleared.
    ''' </summary>
    Public Sub CountdownTimerExpire(ByVal CountdownTarget As Object)
        Dim objTarget As clsApplicationTimers.CountdownTarget = TryCast(CountdownTarget, clsApplicationTimers.CountdownTarget)
        If objTarget Is Nothing OrElse objTarget.Target <> "Site" OrElse current_node Is Nothing OrElse Not TypeOf current_node.Value Is BasePlatinumController Then Exit Sub
        If objTarget.EventID = CountdownEventsID.ClearAlarmVisual Then CType(current_node.Value, BasePlatinumController).ClearAlarmVisual()
    End Sub

    ''' <summary>
    ''' The node of the house with this controller number, Nothing when it was not found.
    ''' </summary>
    Public ReadOnly Property Node(ByVal ControllerNumber As Integer) As LinkedListNode(Of cController)
        Get
            Dim objNode As LinkedListNode(Of cController) = Controllers.First
            While objNode IsNot Nothing
                If objNode.Value.ControlNumber = ControllerNumber Then Return objNode
                objNode = objNode.Next
            End While
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The language of the current house's controller type.
    ''' </summary>
    Public ReadOnly Property LanguageControl() As Object
        Get
            Return current_node.Value.LanguageControl
        End Get
    End Property

    Public Sub AddController(ByVal Controller As cController)
        Controllers.AddLast(Controller)
        If current_node Is Nothing Then current_node = Controllers.First
    End Sub

    Public Sub Clear()
        For Each objController As cController In Controllers
            objController.Dispose()
        Next
        Controllers.Clear()
        current_node = Nothing
    End Sub

End Class
