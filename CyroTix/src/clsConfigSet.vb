' Reads and writes all program settings as one XML file, Config.xml, in the settings folder,
' through XmlSerializer. Load falls back to a fresh default set when the file is missing or cannot
' be read, and Save overwrites the whole file. GlobalSettings, CommunicationSettings and
' MainScreenSettings are written with it. The save/load settings are skipped by the serializer, so
' each load gets a new SaveLoadSettingsSet from the constructor. Errors in either direction are
' logged and never thrown to the caller.
Imports System.Xml.Serialization

''' <summary>
''' The program's settings, kept as Config.xml in the settings folder. Arrays indexed by connection
''' type hold one entry per Communication.TransportersType value.
''' </summary>
Public Class ConfigurationSet

    Public Const CONFIG_FILE As String = "Config.xml"
    ''' <summary>
    ''' One slot per connection type, indices 0 through IPType: arrays declared with upper bound
    ''' NUM_OF_CONN_TYPES - 1 get exactly this many entries.
    ''' </summary>
    Public Const NUM_OF_CONN_TYPES As Integer = Communication.TransportersType.IPType + 1

    Public global_set As New GlobalSettings
    Public comm_set As New CommunicationSettings
    ''' <summary>
    ''' Excluded from Config.xml, so after Load this is always the freshly constructed set, not what
    ''' was saved.
    ''' </summary>
    <XmlIgnore()> Public save_load_set As New SaveLoadSettingsSet
    Public main_screen_set As New MainScreenSettings
    Public DebugSet As Debug_Parameters
    Public SensorsDBSet As New SensorsDBManager.SensorsDBSettings

    Public Sub New()
        ' XmlSerializer builds the object through this constructor before copying in saved fields,
        ' so DebugSet is initialized on Load as well as on New.
        DebugSet.Initialize()
    End Sub

    Public Shared Function Load() As ConfigurationSet
        Dim strFile As String = modConsts.SettingFolder & CONFIG_FILE
        If IO.File.Exists(strFile) Then
            Try
                Using objStream As New IO.FileStream(strFile, IO.FileMode.Open, IO.FileAccess.Read)
                    Return CType(New XmlSerializer(GetType(ConfigurationSet)).Deserialize(objStream), ConfigurationSet)
                End Using
            Catch ex As Exception
                ' A corrupt or unreadable file is only logged; execution falls through to the
                ' default set below, discarding the saved settings.
                Utilities.WriteErrorToFile("ConfigurationSet", "Load", , , ex.ToString)
            End Try
        End If
        Return New ConfigurationSet
    End Function

    Public Sub Save()
        Try
            IO.Directory.CreateDirectory(modConsts.SettingFolder)
            ' FileMode.Create truncates any existing file, so a failure part-way through
            ' serializing can leave it incomplete.
            Using objStream As New IO.FileStream(modConsts.SettingFolder & CONFIG_FILE, IO.FileMode.Create, IO.FileAccess.Write)
                Dim objSerializer As New XmlSerializer(GetType(ConfigurationSet))
                objSerializer.Serialize(objStream, Me)
            End Using
        Catch ex As Exception
            Utilities.WriteErrorToFile("ConfigurationSet", "Save", , , ex.ToString)
        End Try
    End Sub

End Class

Public Class GlobalSettings

    ''' <summary>
    ''' The farm chosen last, per connection type.
    ''' </summary>
    Public FarmName(ConfigurationSet.NUM_OF_CONN_TYPES - 1) As String
    Public SamePassword As Boolean
    Public languageIndex As Lang = Lang.ENGLISH
    Public ScaleMode As Integer
    ''' <summary>
    ''' Upper bound MAX_CONTROLLERS gives MAX_CONTROLLERS + 1 entries, so controller numbers up to
    ''' MAX_CONTROLLERS index directly.
    ''' </summary>
    Public TempReminderFlag(modConsts.MAX_CONTROLLERS) As Integer
    Public SwitchChangeFlag As Integer
    Public FirstTunnelLevel As Integer
    Public FeedScaleFlag As Boolean
    Public FeedByQuantity As Integer
    Public FeedAreaFlag As Boolean
    Public EnableChillFlag As Boolean
    Public AdvanceFeedFlag As Boolean

    Default Public Property Item(ByVal ConnType As Integer) As String
        Get
            ' A connection type that never had a farm chosen reads as "" rather than Nothing; an
            ' index outside 0 to IPType throws.
            If FarmName(ConnType) Is Nothing Then Return ""
            Return FarmName(ConnType)
        End Get
        Set(ByVal value As String)
            FarmName(ConnType) = value
        End Set
    End Property

    Public Function CurrentFarmName(ByVal ConnType As Integer) As String
        Return Item(ConnType)
    End Function

End Class

Public Class CommunicationSettings

    ''' <summary>
    ''' These defaults apply whenever Config.xml is missing or lacks the element.
    ''' </summary>
    Public conn_type As Communication.TransportersType = Communication.TransportersType.IPType
    Public ReloadProtocolConfig As Boolean
    ''' <summary>
    ''' Where an IP farm's controllers answer (the controller stand-in listens on this machine).
    ''' </summary>
    Public IPAddress As String = "127.0.0.1"
    Public IPPort As Integer = 7000
    Public SerialPort As String = "COM1"
    Public BaudRate As Integer = 9600
    Public ProtocolBlockSize As Integer = 255
    ''' <summary>
    ''' The scan pings controller numbers 1 to this one.
    ''' </summary>
    Public LastControllerToScan As Integer = modConsts.MAX_CONTROLLERS

End Class

Public Class SaveLoadSettingsSet

    Private m_arrSettings(ConfigurationSet.NUM_OF_CONN_TYPES - 1) As SitesSaveAndLoad_Settings

    Public Sub New()
        For i As Integer = 0 To m_arrSettings.Length - 1
            m_arrSettings(i).Initialize()
        Next
    End Sub

    Default Public ReadOnly Property Item(ByVal ConnType As Integer) As SitesSaveAndLoad_Settings
        Get
            Return m_arrSettings(ConnType)
        End Get
    End Property

End Class

Public Class MainScreenSettings

    ''' <summary>
    ''' One custom-main-screen flag per connection type.
    ''' </summary>
    Public cust_main_screen(ConfigurationSet.NUM_OF_CONN_TYPES - 1) As Boolean

End Class
