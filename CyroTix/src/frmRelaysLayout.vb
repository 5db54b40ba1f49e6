''' <summary>
''' The relay test window: one tab per house, holding the house's relay panel, whose relay
''' pictures show each relay on (image 1) or off (image 0).
''' </summary>
Public Class frmRelaysLayout
    Inherits Form

    Private m_objTabs As New TabControl With {.Dock = DockStyle.Fill}

    Public Sub New()
        Me.Text = My.Application.Info.ProductName
        Me.Size = New Size(600, 400)
        Me.Controls.Add(m_objTabs)
    End Sub

    Public Sub AddPanel(ByVal ControllerNumber As Integer, ByVal RelaysPanel As Panel)
        Dim objPage As New TabPage(Language("COMMON_house") & " " & ControllerNumber) With {.Name = "House" & ControllerNumber}
        objPage.Controls.Add(RelaysPanel)
        m_objTabs.TabPages.Add(objPage)
        Show()
    End Sub

    ''' <summary>
    ''' RelaysData holds one on/off value per relay, relay 1 first.
    ''' </summary>
    Public Sub RefreshDisplay(ByVal ControllerNumber As Integer, ByVal RelaysData As Object)
        Dim objPage As TabPage = m_objTabs.TabPages("House" & ControllerNumber)
        If objPage Is Nothing Then Exit Sub
        For intRelay As Integer = 1 To RelaysData.Length
            Dim objRelay() As Control = objPage.Controls.Find("Relay" & intRelay, True)
            If objRelay.Length > 0 Then CType(objRelay(0), Label).ImageIndex = IIf(CInt(RelaysData(intRelay - 1)) <> 0, 1, 0)
        Next
    End Sub

End Class
