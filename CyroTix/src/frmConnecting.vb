''' <summary>
''' Connection-progress window reached through the shared DefInstance, which builds a new form when
''' none exists or the previous one was disposed. Calling show_abort enlarges the form, adds an
''' Abort button and shows it. Clicking that button raises AbortConnection_Event for subscribers.
''' </summary>
Public Class frmConnecting

#Region "Upgrade Support "
    Private Shared m_vb6FormDefInstance As frmConnecting
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As frmConnecting
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                ' The flag is true only while the constructor runs inside this getter.
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmConnecting()
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmConnecting)
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region

    Private btnAbort As New Button
    ''' <summary>
    ''' The AbortConnection event fires when the user clicks the Abort button.
    ''' </summary>
    Public Event AbortConnection_Event()


    Private Sub frmConnecting_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = CStr(Language("COMMON_Internet_Connection"))
        Me.Label1.Text = CStr(Language("COMMON_Internet_Msg1"))
        PictureBox1.Image = ImageList1.Images.Item(0)
    End Sub

    Public Sub show_abort()
        ' Width is kept and only the height is set to 136 pixels, making room for the Abort button
        ' added below.
        Me.Size = New Size(Me.Size.Width, 136)
        Me.Controls.Add(btnAbort)
        btnAbort.Location = New System.Drawing.Point(123, 67)
        btnAbort.Text = CStr(Language("Abort"))
        AddHandler btnAbort.Click, AddressOf btnAbortClick
        Me.Show()
    End Sub

    Private Sub btnAbortClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The form does not close itself here, so the subscriber decides what happens on abort.
        RaiseEvent AbortConnection_Event()
    End Sub
End Class
