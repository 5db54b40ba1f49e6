' Holds public settings that table objects share: units, sensor and relay status, table name, size
' and version, and callbacks. Many of these are untyped Object fields. The message assembly passed
' to the constructor and the RelatedTables list are the state that Dispose releases.
Imports DalnoMex

Public Class TablesPreferencesInitiator
    Implements IDisposable
    Public DeviceID As Integer
    Public AlarmLangCollection
    Public AnalogOutputs()
    Public CapacityUnit
    Public CommunicationMessageAssembly
    Public CurrentUserPassword
    Public EmergencyCardSlotLocation As List(Of Integer)
    Public EventManager
    Public GrowthDay
    Public HumiditySensorsStatus() As EXIST_STATUS
    Public IsBigEndian
    Public LangCollection
    Public LengthUnit
    Public PressureUnit
    Public RainUnit
    ''' <summary>
    ''' Created with the object, so Clear in Dispose has a list to work on unless it is replaced
    ''' with Nothing.
    ''' </summary>
    Public RelatedTables As New List(Of Object)
    Public RelaysLayout()
    Public RelayStatus() As RelayStatus
    Public ScaleMode As ScaleMode
    Public SetForm
    Public SetTemperature
    Public SpeedUnit
    Public TableCaption
    Public TableName
    Public TableSize
    Public Table_Version
    Public TargetPressure
    Public TemperatureSensors As New List(Of Int16)
    Public TemperatureUnit, VentMode
    Public WeightUnit
    Public ZeroPressure
    Public SaveHistoryTableDatabaseFunction As Action(Of System.Data.DataTable)
    Public OfflineMode As Boolean
    Public OfflineManager
    Public GetTableSizeAndVersion As FuncGetTableSizeAndVersion

    Public Sub New()
    End Sub
    Public Sub New(ByVal MessageAssembly As Object)
        CommunicationMessageAssembly = MessageAssembly
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The disposing flag is not checked, so both references are released on every call.
        Dispose(True)
    End Sub
    ''' <summary>
    ''' Lets go of the message assembly and the related tables.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        CommunicationMessageAssembly = Nothing
        RelatedTables.Clear()
    End Sub
End Class
