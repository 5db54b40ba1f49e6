' Builds the relay test display for one house and remembers the test window's position and size
' between runs. The constructor lays out one row per installed card: a label with the card's slot,
' then one label per channel, named and numbered by absolute relay number. It then loads the saved
' layout, if any. Layouts are stored per controller number as XML. Save replaces the layout in
' memory and on disk, and Dispose releases the panel with all its labels.
Imports System.Xml.Serialization

''' <summary>
''' Where the relay test window of a house stands, kept per house in the settings folder.
''' </summary>
Public Class RelayTestFormLayout
    Public Left As Integer
    Public Top As Integer
    Public Width As Integer
    Public Height As Integer
End Class

''' <summary>
''' Lays out a house's installed relay cards for the relay test: one row of relay pictures per card
''' (ImgListRelay), and keeps the test window's layout (RelayTestFormLayout) between runs.
''' </summary>
Public Class clsRelayTestLayoutManager
    Implements IDisposable

    Private Const RELAY_SIZE As Integer = 40
    Private m_strLayoutFile As String
    Private m_objPanel As New FlowLayoutPanel
    Private m_objLayout As RelayTestFormLayout

    ''' <summary>
    ''' InstalledRelaysCard, TotalChannelsPerRelayCard and FirstAbsChannelsPerRelayCard hold one
    ''' entry per installed card, in slot order.
    ''' </summary>
    Public Sub New(ByVal SettingFolder As String, ByVal InstalledRelaysCard As Object, ByVal InstalledRelaysCardSlots As Object, ByVal TotalChannelsPerRelayCard As Object,
                   ByVal FirstAbsChannelsPerRelayCard As Object, ByVal RelayImages As ImageList, ByVal LightImages As ImageList, ByVal ControllerNumber As Integer,
                   ByVal Configurator As Object, ByVal MemoryVersion As Integer)
        ' SettingFolder is concatenated, not combined, so it must end with a separator; controller
        ' 3 gives RelayTestLayout_3.xml.
        m_strLayoutFile = SettingFolder & "RelayTestLayout_" & ControllerNumber & ".xml"
        m_objPanel.FlowDirection = FlowDirection.TopDown
        m_objPanel.AutoScroll = True
        m_objPanel.Dock = DockStyle.Fill
        ' The card arguments are late-bound Objects, so any collection with Count and a default
        ' indexer works, and a mismatch fails only at run time.
        For intCard As Integer = 0 To InstalledRelaysCard.Count - 1
            Dim objRow As New FlowLayoutPanel With {.AutoSize = True, .WrapContents = False}
            objRow.Controls.Add(New Label With {.Text = CStr(InstalledRelaysCardSlots(intCard)), .Width = RELAY_SIZE, .TextAlign = ContentAlignment.MiddleCenter})
            For intChannel As Integer = 0 To TotalChannelsPerRelayCard(intCard) - 1
                ' Absolute relay number is the card's first absolute channel plus the channel
                ' offset: first channel 16, offset 2 gives Relay18.
                Dim intRelay As Integer = FirstAbsChannelsPerRelayCard(intCard) + intChannel
                ' ImageIndex -1 shows no picture from RelayImages until one is assigned.
                objRow.Controls.Add(New Label With {.Name = "Relay" & intRelay, .Text = CStr(intRelay), .ImageList = RelayImages, .ImageIndex = -1,
                                                    .Size = New Size(RELAY_SIZE, RELAY_SIZE), .TextAlign = ContentAlignment.BottomCenter})
            Next
            m_objPanel.Controls.Add(objRow)
        Next
        m_objLayout = LoadLayout()
    End Sub

    Public ReadOnly Property RelaysContainerPanel() As Panel
        Get
            Return m_objPanel
        End Get
    End Property

    Public ReadOnly Property FormLayout() As RelayTestFormLayout
        Get
            Return m_objLayout
        End Get
    End Property

    Private Function LoadLayout() As RelayTestFormLayout
        If IO.File.Exists(m_strLayoutFile) Then
            Try
                Using objStream As New IO.FileStream(m_strLayoutFile, IO.FileMode.Open, IO.FileAccess.Read)
                    Return CType(New XmlSerializer(GetType(RelayTestFormLayout)).Deserialize(objStream), RelayTestFormLayout)
                End Using
            Catch ex As Exception
                Utilities.WriteErrorToFile("clsRelayTestLayoutManager", "LoadLayout", , , ex.ToString)
            End Try
        End If
        ' Nothing means no saved layout or an unreadable file; callers must handle it.
        Return Nothing
    End Function

    Public Sub Save(ByVal Layout As RelayTestFormLayout)
        ' Set before writing, so FormLayout reports the new layout even if writing the file then
        ' throws.
        m_objLayout = Layout
        ' Unlike LoadLayout, errors here are not caught and propagate to the caller.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(m_strLayoutFile))
        Using objStream As New IO.FileStream(m_strLayoutFile, IO.FileMode.Create, IO.FileAccess.Write)
            Dim objSerializer As New XmlSerializer(GetType(RelayTestFormLayout))
            objSerializer.Serialize(objStream, Layout)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_objPanel.Dispose()
    End Sub

End Class
