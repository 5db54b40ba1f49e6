''' <summary>
''' The program's timers: the relay test's refresh (relaysTableTimer reads the relays of the
''' current house and shows them), and countdowns that raise CountdownTimerExpire on the events
''' manager when they run out.
''' </summary>
Public Class clsApplicationTimers

    Public WithEvents relaysTableTimer As New Timer With {.Interval = 1000}

    ''' <summary>
    ''' What a countdown hands to CountdownTimerExpire.
    ''' </summary>
    Public Class CountdownTarget
        Public Target As String
        Public EventID As CountdownEventsID
        Public Parameter As Object
    End Class

    Public Sub StartCoundown(ByVal Target As String, ByVal EventID As CountdownEventsID, ByVal Seconds As Integer, ByVal Parameter As Object)
        Dim objTimer As New Timer With {.Interval = Math.Max(1, Seconds * 1000)}
        Dim objTarget As New CountdownTarget With {.Target = Target, .EventID = EventID, .Parameter = Parameter}
        AddHandler objTimer.Tick, Sub()
                                      objTimer.Stop()
                                      objTimer.Dispose()
                                      EventManagerObj.Raise_Event(clsEventsManager.Events.CountdownTimerExpire, objTarget)
                                  End Sub
        objTimer.Start()
    End Sub

    Private Sub relaysTableTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles relaysTableTimer.Tick
        If mySite.current_node Is Nothing OrElse Not TypeOf mySite.current_node.Value Is BasePlatinumController Then
            relaysTableTimer.Stop()
            Exit Sub
        End If
        CType(mySite.current_node.Value, BasePlatinumController).ReadRelayTest()
    End Sub

End Class
