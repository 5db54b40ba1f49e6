Option Explicit On
Imports System.ComponentModel
Imports DalnoMex


''' DEVICE GROUP WITH LIMITED AMOUNT OF DEVICES
Public Class cDeviceGroup : Implements IDisposable

	Private Const CONNECTED As Boolean = True
	Private Const NOT_CONNECTED As Boolean = False

	Private m_listStrGroupNames As List(Of String)
	Private m_intGroupID As Short
	Private m_intTotalDevicesForGroup As Short	'Max Devices For This Group

	Private m_listIntConnectedDevicesNumbers As New Dictionary(Of CARD_KIND, SortedSet(Of Short)) 'Connected cards of this device
	Private m_listIntFreeDevicesNumbers As New List(Of Short) 'list of all devices IDs this device may connect to
	Private m_listActiveDevicesIds As New List(Of Short) ' active devices numbers 
	Private m_listGroupDevices As New SortedList(Of Short, cDevice)
	Private m_listActiveDevicesNumbers As New List(Of Short)
	Private m_objDevice As cDevice

	Private m_enumTypeOfIO As TypeOfIO
	Private m_enumOutputDeviceTypeIS As OutputDeviceTypeIs
	Private m_enumInputDeviceTypeIS As InputDeviceTypeIs

	Private m_boolDisplayOutsideLayoutScreen As Boolean = True

	Public Sub New()
		m_listStrGroupNames = New List(Of String)
	End Sub


	Public Property DisplayOutsideLayoutScreen() As Boolean
		Get
			Return m_boolDisplayOutsideLayoutScreen
		End Get
		Set(ByVal value As Boolean)
			m_boolDisplayOutsideLayoutScreen = value
		End Set
	End Property


	Private Sub InitGroupDevices()
		Dim devicesCount As Short = m_intTotalDevicesForGroup
		m_listGroupDevices.Clear()
		m_listIntFreeDevicesNumbers.Clear()
		' Devices are numbered 1 to max, and a max of 0 leaves the group empty.
		For i As Int16 = 1 To devicesCount
			SetDevice(m_intGroupID, i)
			m_listGroupDevices.Add(m_objDevice.DeviceNumber, m_objDevice)
			m_listIntFreeDevicesNumbers.Add(m_objDevice.DeviceNumber)
		Next
	End Sub

	Private Sub SetDevice(Device As cDevice)
		m_objDevice = Device
	End Sub

	Private Sub SetDevice(GroupID As Short, DeviceNumber As Short)
		m_objDevice = New cDevice(GroupID, DeviceNumber)
	End Sub
	''' <summary>
	''' Create A Device Instance Of cDevice Type
	''' </summary>
	''' <param name="GroupID"></param>
	''' <param name="DeviceNumber"></param>
	''' <param name="IOType"></param>
	''' <remarks></remarks>
	Private Sub SetDevice(GroupID As Short, DeviceNumber As Short, IOType As DeviceIOType)
		m_objDevice = New cDevice(GroupID, DeviceNumber, IOType)
	End Sub

	''' <summary>
	''' This method never called directly by outside caller module
	''' Full instance of device also injected by this call.
	''' </summary>
	''' <param name="DeviceNumber"></param>
	''' <param name="ConfigData"></param>
	Private Sub UpdateDeviceCardData(DeviceNumber As Short, ConfigData As DeviceConfigData)
		'every update on info original from device application tray
		If m_listGroupDevices.Count > 0 AndAlso m_listGroupDevices.ContainsKey(DeviceNumber) Then
			' The number is taken out before the re-add because SortedList.Add throws on a key
			' already present. If the number is not in the group, whatever device m_objDevice
			' holds at this point is stored, so callers must set m_objDevice first.
			m_objDevice = m_listGroupDevices.Item(DeviceNumber)
			m_listGroupDevices.Remove(DeviceNumber)
		End If
		' A missing config is replaced by an empty one with slot 0, so the device always has
		' ConfigData.
		If IsNothing(ConfigData) Then
			ConfigData = New DeviceConfigData
			ConfigData.CardSlotNumber = 0
		End If
		m_objDevice.ConfigData = ConfigData
		m_objDevice.DeviceGroupKeyName = m_listStrGroupNames.FirstOrDefault
		m_listGroupDevices.Add(DeviceNumber, m_objDevice)
	End Sub

	Default Public Property Name(lang As Lang) As String
		Get
			' This falls back to index 0 (the key) when the list has no entry for lang or
			' holds only the key. An empty localized name falls back to index 1. For example,
			' {"key","A"} with lang index 2 returns "key".
			If m_listStrGroupNames.Count <= lang Or m_listStrGroupNames.Count <= 1 Then
				Return m_listStrGroupNames(0)
			Else
				Return IIf(m_listStrGroupNames(lang) = String.Empty, m_listStrGroupNames(1), m_listStrGroupNames(lang))
			End If
		End Get
		Set(value As String)
			' The entry for lang must already exist. The List indexer throws instead of
			' growing the list.
			m_listStrGroupNames(lang) = value
		End Set
	End Property

	''' <summary>
	''' kep of group name must always be names[0], 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property MuliLangNames As List(Of String)
		Set(value As List(Of String))
			If value IsNot Nothing Then
				' Index 0 of the given list is skipped because the key is set through KeyName.
				' The names are appended, so a second assignment adds duplicates instead of
				' replacing them.
				m_listStrGroupNames.AddRange(value.Skip(1))
			End If
		End Set
		Get
			Return m_listStrGroupNames
		End Get
	End Property

	''' <summary>
	''' Return the KEY of the Group Names
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property KeyName As String
		Get
			Return m_listStrGroupNames(0)
		End Get
		Set(value As String)
			' The value is appended, so it becomes the key at index 0 only when the list is
			' still empty.
			m_listStrGroupNames.Add(value)
		End Set
	End Property

	Public Property GroupID() As Byte
		Get
			Return CByte(m_intGroupID)
		End Get
		Set(ByVal value As Byte)
			m_intGroupID = value
		End Set
	End Property
	''' <summary>
	''' this property is used to set maximum devices for this group
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Property GroupMaxDevices() As Short
		Get
			Return m_intTotalDevicesForGroup
		End Get
		Set(ByVal value As Short)
			m_intTotalDevicesForGroup = value
			' This only adds the numbers from 1 to the new max that are missing, and puts each
			' one in the free pool. For example, with 4 devices, setting 6 adds devices 5 and
			' 6. Lowering the max never removes devices. Set GroupID first, because new
			' devices take m_intGroupID.
			If value - m_listGroupDevices.Count = 0 Then Return
			For i As Int16 = 1 To m_intTotalDevicesForGroup
				SetDevice(m_intGroupID, i)
				If Not m_listGroupDevices.ContainsKey(m_objDevice.DeviceNumber) Then
					m_listGroupDevices.Add(m_objDevice.DeviceNumber, m_objDevice)
					m_listIntFreeDevicesNumbers.Add(m_objDevice.DeviceNumber)
				End If
			Next
		End Set
	End Property

	Friend Property OutputDeviceTypeIs() As OutputDeviceTypeIs
		Get
			Return m_enumOutputDeviceTypeIS
		End Get
		Set(ByVal value As OutputDeviceTypeIs)
			m_enumOutputDeviceTypeIS = value
		End Set
	End Property
	Friend Property InputDeviceTypeIs() As InputDeviceTypeIs
		Get
			Return m_enumInputDeviceTypeIS
		End Get
		Set(ByVal value As InputDeviceTypeIs)
			m_enumInputDeviceTypeIS = value
		End Set
	End Property

	Friend Property GroupIOType(DeviceNumber As Short) As DeviceIOType
		Get
			Return m_listGroupDevices.Item(DeviceNumber).DeviceIOType
		End Get
		Set(ByVal value As DeviceIOType)
			m_listGroupDevices(DeviceNumber).DeviceIOType = value
			' The field is reset to its zero value, and only analog or digital inputs set
			' Input_Device. It is group-wide, so the last device written decides it.
			m_enumTypeOfIO = 0
			If value = DeviceIOType.AnalogInput Or value = DeviceIOType.DigitalInput Then m_enumTypeOfIO = TypeOfIO.Input_Device
		End Set
	End Property

	Friend Property TypeOfIO() As TypeOfIO
		Get
			Return m_enumTypeOfIO
		End Get
		Set(ByVal value As TypeOfIO)
			m_enumTypeOfIO = value
		End Set
	End Property

	Friend ReadOnly Property IsDeviceConnect(DeviceNumber As Short) As Boolean
		Get
			' This is answered from the card-kind sets, while ConnectedDevices reads
			' cDevice.ConnectStatus. ElementAtOrDefault yields Nothing when no set holds the
			' number.
			Return Not IsNothing((From kvp In m_listIntConnectedDevicesNumbers.Values Where kvp.Contains(DeviceNumber)).ElementAtOrDefault(0))
		End Get
	End Property
	Friend Property DeviceActive(DeviceNumber As Short) As Boolean
		Set(value As Boolean)
			If value Then
				' The Contains check keeps each number listed once. Removing an absent number
				' does nothing.
				If Not m_listActiveDevicesNumbers.Contains(DeviceNumber) Then m_listActiveDevicesNumbers.Add(DeviceNumber)
			Else
				m_listActiveDevicesNumbers.Remove(DeviceNumber)
			End If
		End Set
		Get
			Return m_listActiveDevicesNumbers.Contains(DeviceNumber)
		End Get
	End Property
	Friend ReadOnly Property TotalActiveDevices() As Short
		Get
			Return m_listActiveDevicesNumbers.Count
		End Get
	End Property

	''' <summary>
	''' List of all connected devices regardless the kind of card (includes BOTH Analog And digital)
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend ReadOnly Property ConnectedDevices As List(Of cDevice)
		Get
			Return m_listGroupDevices.Values.Where(Function(x) x.ConnectStatus = ConnectStatus.Connect).ToList
		End Get
	End Property

	''' <summary>
	''' List of connected devices config data regardless the kind of card
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend ReadOnly Property ConnectedDevicesCofigData As List(Of DeviceConfigData)
		Get
			m_listGroupDevices.Values.Where(Function(x) x.ConnectStatus = ConnectStatus.Connect).Select(Function(o) o.ConfigData).ToList()
			Return m_listGroupDevices.Values.Where(Function(x) x.ConnectStatus = ConnectStatus.Connect).Select(Function(o) o.ConfigData).ToList()
		End Get
	End Property

	''' <summary>
	''' Total Connected Devices Of The Given Card Kind (if any) 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend ReadOnly Property TotalConnectedDevices(CardKind As CARD_KIND) As Short
		Get
			Try
				' A card kind that was never connected has no key. The KeyNotFoundException is
				' reported as 0.
				Return m_listIntConnectedDevicesNumbers(CardKind).Count
			Catch ex As Exception
				Return 0
			End Try
		End Get
	End Property

	''' <summary>
	''' Total Connected Devices Of All Card Kinds (if any) 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend ReadOnly Property TotalConnectedDevices() As Short
		Get
			Return m_listIntConnectedDevicesNumbers.Sum(Function(x) x.Value.Count)
		End Get
	End Property

	''' <summary>
	''' List of all devices IDs this device may connect to
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend ReadOnly Property FreeDevicesNumbers As List(Of Short)
		Get
			' This returns the live list, not a copy, so changes by callers alter the free
			' pool.
			Return m_listIntFreeDevicesNumbers
		End Get
	End Property

	''' <summary>
	''' all devices numbers that this group consists
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend ReadOnly Property ActiveDevicesNumbers As List(Of Short)
		Get
			' This returns the live list, so changes by callers alter the active state.
			Return m_listActiveDevicesNumbers
		End Get
	End Property

	''' <summary>
	''' Connected Devices Numbers Of The Given Card Kind
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend ReadOnly Property ConnectedDevicesNumbers(CardKind As CARD_KIND) As List(Of Short)
		Get
			' There is no guard here, so a card kind that was never connected throws
			' KeyNotFoundException.
			Return m_listIntConnectedDevicesNumbers(CardKind).ToList
		End Get
	End Property
	''' <summary>
	''' Returns list of only IDs of the CONNECTED devices 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend ReadOnly Property ConnectedDevicesIDs() As List(Of Integer)
		Get
			m_listGroupDevices.Values.Where(Function(x) x.ConnectStatus = ConnectStatus.Connect).Select(Function(o) o.DeviceID.DeviceID).ToList()
			Return m_listGroupDevices.Values.Where(Function(x) x.ConnectStatus = ConnectStatus.Connect).Select(Function(o) o.DeviceID.DeviceID).ToList()
		End Get
	End Property
	''' <summary>
	''' Returns list of only IDs of all devices attached to this group
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend ReadOnly Property GroupDevicesIDs() As List(Of Integer)
		Get
			Return m_listGroupDevices.Values.Select(Function(o) o.DeviceID.DeviceID).ToList()
		End Get
	End Property

	Friend ReadOnly Property GroupDevices() As List(Of cDevice)
		Get
			Return m_listGroupDevices.Values.ToList
		End Get
	End Property

	''' <summary>
	''' returns the device of this group with the given ID
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend ReadOnly Property Device(DeviceID As Integer) As cDevice
		Get
			Return m_listGroupDevices.Values.FirstOrDefault(Function(x) x.ID = DeviceID)
		End Get
	End Property

	Friend Sub ClearAll()
		m_listIntConnectedDevicesNumbers.Clear()
		m_listActiveDevicesIds.Clear()
		m_listActiveDevicesNumbers.Clear()
		m_listIntFreeDevicesNumbers.Clear()
		' Every cDevice is replaced by a new instance with all numbers free, so references
		' held elsewhere no longer belong to the group.
		InitGroupDevices()
	End Sub

	Public Shared Function ToSortedList(Of TSource, TKey, TValue)(source As IEnumerable(Of TSource), keySelector As Func(Of TSource, TKey), valueSelector As Func(Of TSource, TValue)) As SortedList(Of TKey, TValue)

		Dim result = New SortedList(Of TKey, TValue)
		For Each element In source
			' Keys are sorted regardless of the source order, and a repeated key throws
			' ArgumentException.
			result.Add(keySelector(element), valueSelector(element))
		Next
		Return result
	End Function


	''' <summary>
	''' A new device was connected to the reconnected cause some data change on it
	''' the device itself got into ne group after first added to the general group
	''' </summary>
	''' <param name="DeviceNumber"></param>
	''' <param name="ConfigData"></param>
	''' <remarks></remarks>
	Friend Sub ConnectDevice(DeviceNumber As Short, ConfigData As DeviceConfigData)

		Dim tmpIntList As SortedSet(Of Short)

		' ConfigData must not be Nothing, since its CardKind is read here before the fallback
		' in UpdateDeviceCardData. The set is taken out and added back because Dictionary.Add
		' throws on an existing key.
		If Not m_listIntConnectedDevicesNumbers.Keys.Contains(ConfigData.CardKind) Then
			tmpIntList = New SortedSet(Of Short)
		Else
			tmpIntList = m_listIntConnectedDevicesNumbers(ConfigData.CardKind)
			m_listIntConnectedDevicesNumbers.Remove(ConfigData.CardKind)
		End If

		If Not tmpIntList.Contains(DeviceNumber) Then
			tmpIntList.Add(DeviceNumber)
		End If

		m_listIntConnectedDevicesNumbers.Add(ConfigData.CardKind, tmpIntList)

		' This fresh instance is stored only when the number is not yet in the group.
		' Otherwise UpdateDeviceCardData swaps in the existing device and keeps it.
		SetDevice(m_intGroupID, DeviceNumber)

		'Here new Device instance is created and placed into m_objDevice of current device group
		UpdateDeviceCardData(DeviceNumber, ConfigData)

		' thi is a device number
		m_listIntFreeDevicesNumbers.Remove(DeviceNumber)
	End Sub

	Friend Sub DisconnectDevice(DeviceNumber As Short)
		' The card kind is not known here, so the number is removed from every set. Empty sets
		' stay in the dictionary and report a count of 0.
		For Each connectedNumbers In m_listIntConnectedDevicesNumbers.Values
			connectedNumbers.Remove(DeviceNumber)
		Next
		' This adds without a duplicate check. The pool stays unique only if each disconnect
		' follows a connect.
		m_listIntFreeDevicesNumbers.Add(DeviceNumber)
		UpdateDeviceCardData(DeviceNumber, New DeviceConfigData)
	End Sub
	''' <summary>
	''' The UShort is used as the Short key and throws KeyNotFoundException when the number is
	''' absent.
	''' </summary>
	Friend Function DeviceID(DeviceNumber As UShort) As Integer
		Return m_listGroupDevices.Item(DeviceNumber).ID
	End Function
	Friend Function DeviceIDByChannelNumber(ChannelNumber As UShort) As Integer
		' FirstOrDefault yields Nothing when no device has the channel, and reading ID then
		' throws.
		Return m_listGroupDevices.Values.FirstOrDefault(Function(x) x.DeviceChannel = ChannelNumber).ID
	End Function

	Friend Function FirstDeviceID() As Long
		' Devices are keyed from 1, so this throws while the group is empty.
		Return m_listGroupDevices.Item(1).ID
	End Function

	Friend Function LastDeviceID() As Long
		' The key equals the max, so this throws when no device exists at the current max
		' number.
		Return m_listGroupDevices.Item(m_intTotalDevicesForGroup).ID
	End Function

	Friend Function DeviceNumber(DeviceID As Long) As Short
		Return cDevice.ParseDeviceID(DeviceID, DeviceIDParts.DeviceNumber)
	End Function
	''' <summary>
	''' return device name by group ID and device number
	''' </summary>
	''' <param name="DeviceID"></param>
	''' <remarks></remarks>
	Friend Function DeviceName(DeviceID As Long, Inlanguage As DalnoMex.Lang, Optional NameToNumberSeperator As String = " ") As String
		Return Me.m_listStrGroupNames(1)
	End Function

	Friend Sub SetMuliLangNames(MultiLangNames As List(Of String))
		m_listStrGroupNames.AddRange(MultiLangNames.Skip(1))
	End Sub

	Friend Function DevicesByCardType(card As CARD_KIND) As List(Of cDevice)
		Dim devices As New List(Of cDevice)
		Return m_listGroupDevices.Values.Where(Function(x) x.DeviceCardKind = card).ToList
	End Function
	Friend Function DevicesByGroupIOType(GroupIOType As DeviceIOType) As List(Of cDevice)

		Dim devices As New List(Of cDevice)
		Return m_listGroupDevices.Values.Where(Function(x) x.DeviceIOType = GroupIOType).ToList
	End Function

	Friend Function DeviceCardType(DeviceNumber As Short) As CARD_KIND
		' First throws InvalidOperationException when no device has this number.
		Return m_listGroupDevices.Values.First(Function(x) x.DeviceNumber = DeviceNumber).DeviceCardKind
	End Function

	Friend Function IsChannelAssign(Channel As Short, lang As Lang) As Boolean
		If IsNothing(m_listGroupDevices.Values.FirstOrDefault(Function(x) x.DeviceChannel = Channel And x.ConnectStatus = ConnectStatus.Connect)) Then
			Return False
		End If
		Return True
	End Function


#Region "IDisposable Support"
	Private disposedValue As Boolean ' To detect redundant calls

	' IDisposable
	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not Me.disposedValue Then
			If disposing Then
				Utilities.DisposeObject(m_listStrGroupNames)	'List of string to hold Hebrew/English name of the group for each language. Index zero always contains language
				' independent KEY for the name e.g. "House1Lights"
				Utilities.DisposeObject(m_listIntConnectedDevicesNumbers)	'Sorted List Containing All Connected Devices In Order (to maintain order)
				Utilities.DisposeObject(m_listIntFreeDevicesNumbers)	'Maintain Free Devices Pool
				Utilities.DisposeObject(m_listActiveDevicesIds) 'List Of Active Devices Numbers 
				For Each item In m_listGroupDevices.Values : Utilities.DisposeObject(item) : Next
				Utilities.DisposeObject(m_listGroupDevices)
				Utilities.DisposeObject(m_listActiveDevicesNumbers)
				Utilities.DisposeObject(m_objDevice)
			End If
		End If
		' This is set even when disposing is False, so a later Dispose(True) releases nothing.
		Me.disposedValue = True
	End Sub

	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region

End Class
