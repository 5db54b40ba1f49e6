' Windows Forms under Mono are not safe to drive from several test threads at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What several table tests need beside the table: a closer for the modal boxes a failure shows,
''' and the display a Set reads from, bound to the grid as the main window binds it.
''' </summary>
Public Module TestScreens

    ''' <summary>
    ''' Closes this thread's message boxes as soon as they show; stop the timer once the call that may
    ''' show one is done.
    ''' </summary>
    Public Function MessageBoxesClosedAsTheyShow() As System.Windows.Forms.Timer
        Dim objTimer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler objTimer.Tick, Sub()
                                      For Each objForm As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList
                                          If Not objForm.InvokeRequired AndAlso objForm.GetType.Name.Contains("MessageBox") Then objForm.Close()
                                      Next
                                  End Sub
        objTimer.Start()
        Return objTimer
    End Function

    Public Function DisplayOf(ByVal objGrid As DalnoMex.datagridTable) As DalnoMex.datagridDisplay
        Dim objView As New System.Windows.Forms.DataGridView
        objView.BindingContext = New System.Windows.Forms.BindingContext
        objView.DataSource = objGrid.GetDataTable
        Dim objFormat As New DalnoMex.datagridFormat
        objFormat.Initialize(objGrid.GetDataTable)
        Dim objDisplay As New DalnoMex.datagridDisplay
        objDisplay.Initialize(objView, New System.Windows.Forms.Label, objFormat, objView.Font)
        Return objDisplay
    End Function

End Module
