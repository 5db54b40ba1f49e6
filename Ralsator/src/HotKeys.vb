' Holds one controller table, command 119, in one of two fixed binary layouts (version 4 or
' version 5) and exposes its fields as read-only properties. InitializeTable links the MainScreen,
' Setup and HotKeyFlag objects from the related list and initializes the struct that matches
' Table_Version. ReadData may first drive a HotKeyFlag read and transmit, then hands off to the
' base ReadData. CopyData moves every field between conv_buf and the active struct in one fixed
' sequence. Every property checks Table_Version on each call, so the version must be settled
' before values are read.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports SolnoLio
Imports DalnoMex
Imports Ralsator.Setup
Imports Ralsator.HotKeyFlag
Imports Ralsator.MainScreen

''' <summary>
''' Only one of the two structs is live at a time, chosen by Table_Version; the other is never read
''' or written by this class.
''' </summary>
Public Class HotKeys
   Inherits cPlatinumTable
   ''' <summary>
   ''' Layout for Table_Version 4, filled and drained only by CopyDataVer4.
   ''' </summary>
   Private _HotKeys_Struct As HotKeys_Struct
   ''' <summary>
   ''' Layout for Table_Version 5; it carries Allow_Weight, Weight_Day, Weight_Cycle_Size and Dummy
   ''' between the curtain pairs and Low_Alarm, which version 4 lacks.
   ''' </summary>
   Private _HotKeys_StructVer5 As HotKeys_StructVer5
   ' Related screens
   Protected _HotKeyFlag As HotKeyFlag
   ''' <summary>
   ''' Set in InitializeTable when an object whose runtime type name is exactly MainScreen is in the
   ''' related list; it stays Nothing otherwise.
   ''' </summary>
   Protected _MainScreen As MainScreen
   ''' <summary>
   ''' Set the same way as _MainScreen, from a related object whose type name is exactly Setup.
   ''' </summary>
   Protected _Setup As Setup
   ''' <summary>
   ''' Position in _RelatedObjects at which the HotKeyFlag object was found during InitializeTable.
   ''' </summary>
   Protected _HotKeyFlagIndex As Integer
   ''' <summary>
   ''' Puts this table's command number in the inherited field at construction, so it is in place
   ''' before InitializeTable or ReadData run.
   ''' </summary>
   Sub New()
      ' Class constructor
      m_intTableCommandID = 119
   End Sub

   ' Standard fields
   Public ReadOnly Property PreMinLevel As Byte
      Get
         ' Only versions 4 and 5 are handled; for any other Table_Version the getter reaches End
         ' Get without a Return and yields 0, the Byte default.
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Pre_Min_Level
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Pre_Min_Level
         End If
      End Get
   End Property

   ''' <summary>
   ''' Same version dispatch as PreMinLevel, with 0 for any version other than 4 or 5.
   ''' </summary>
   Public ReadOnly Property PreMaxLevel As Byte
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Pre_Max_Level
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Pre_Max_Level
         End If
      End Get
   End Property

   ''' <summary>
   ''' As the Default property, an instance can be indexed directly, so x(1) means SiloStatus(1);
   ''' CopyData fills only indices 0 and 1.
   ''' </summary>
   Default Public ReadOnly Property SiloStatus(index As Integer) As Byte
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Silo_Status(index)
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Silo_Status(index)
         End If
      End Get
   End Property
   ''' <summary>
   ''' i picks one of seven curtain rows (0 to 6) and j one of two values (0 or 1), matching the
   ''' row-major order CopyData uses; for example Curtain(3, 1) is curtain value number 2*3+1 = 7,
   ''' counting from 0.
   ''' </summary>
   Public ReadOnly Property Curtain(i As Integer, j As Integer) As Byte
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Curtain(i, j)
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Curtain(i, j)
         End If
      End Get
   End Property

   ''' <summary>
   ''' The Short properties return the raw struct value with no scaling here; an unhandled version
   ''' again yields 0.
   ''' </summary>
   Public ReadOnly Property LowAlarm As Short
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Low_Alarm
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Low_Alarm
         End If
      End Get
   End Property

   Public ReadOnly Property HighAlarm As Short
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.High_Alarm
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.High_Alarm
         End If
      End Get
   End Property

   Public ReadOnly Property PreHeatTemp As Short
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Pre_Heat_Temp
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Pre_Heat_Temp
         End If
      End Get
   End Property

   Public ReadOnly Property PreTunnelTemp As Short
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Pre_Tunnel_Temp
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Pre_Tunnel_Temp
         End If
      End Get
   End Property

   Public ReadOnly Property StdTunnelTempOn As Short
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Std_Tunnel_Temp_On
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Std_Tunnel_Temp_On
         End If
      End Get
   End Property

   Public ReadOnly Property StdTunnelTempOff As Short
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Std_Tunnel_Temp_Off
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Std_Tunnel_Temp_Off
         End If
      End Get
   End Property

   Public ReadOnly Property StdNaturalTempOn As Short
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Std_natural_Temp_On
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Std_natural_Temp_On
         End If
      End Get
   End Property

   Public ReadOnly Property StdNaturalTempOff As Short
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Std_natural_Temp_Off
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Std_natural_Temp_Off
         End If
      End Get
   End Property

   Public ReadOnly Property StdTargetHumidity As Short
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Std_Target_Humidity
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Std_Target_Humidity
         End If
      End Get
   End Property

   ''' <summary>
   ''' CopyData fills indices 0 to 3.
   ''' </summary>
   Public ReadOnly Property BroodTemp(index As Integer) As Short
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Brood_Temp(index)
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Brood_Temp(index)
         End If
      End Get
   End Property

   ''' <summary>
   ''' CopyData fills indices 0 to 3, as for BroodTemp.
   ''' </summary>
   Public ReadOnly Property MinVent(index As Integer) As Short
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.MinVent(index)
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.MinVent(index)
         End If
      End Get
   End Property

   ''' <summary>
   ''' CopyData fills only indices 0 and 1 here, while BirdAverage, BirdLast and BirdCount each get
   ''' three entries (0 to 2).
   ''' </summary>
   Public ReadOnly Property BirdRef(index As Integer) As UShort
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Bird_Ref(index)
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Bird_Ref(index)
         End If
      End Get
   End Property

   ''' <summary>
   ''' Indices 0 to 2 are filled by CopyData.
   ''' </summary>
   Public ReadOnly Property BirdAverage(index As Integer) As UShort
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Bird_Average(index)
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Bird_Average(index)
         End If
      End Get
   End Property

   Public ReadOnly Property BirdLast(index As Integer) As UShort
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Bird_Last(index)
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Bird_Last(index)
         End If
      End Get
   End Property

   ''' <summary>
   ''' Indices 0 to 2 are filled by CopyData.
   ''' </summary>
   Public ReadOnly Property BirdCount(index As Integer) As UShort
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Bird_Count(index)
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Bird_Count(index)
         End If
      End Get
   End Property

   ''' <summary>
   ''' Indices 0 and 1 are filled by CopyData, matching the two silos in SiloStatus.
   ''' </summary>
   Public ReadOnly Property SiloA2D(index As Integer) As UShort
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Silo_A2D(index)
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Silo_A2D(index)
         End If
      End Get
   End Property

   Public ReadOnly Property SiloZero(index As Integer) As UShort
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Silo_Zero(index)
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Silo_Zero(index)
         End If
      End Get
   End Property

   ''' <summary>
   ''' With no As clause this property is typed Object, so callers get a boxed value; for an
   ''' unhandled version the explicit Return 0 gives a boxed Integer 0 rather than the struct's
   ''' element type.
   ''' </summary>
   Public ReadOnly Property SiloWeight(index As Integer)
      Get
         If Table_Version = 4 Then
            Return _HotKeys_Struct.Silo_Weight(index)
         ElseIf Table_Version = 5 Then
            Return _HotKeys_StructVer5.Silo_Weight(index)
         End If
         Return 0
      End Get
   End Property

   ''' <summary>
   ''' Exists only in the version 5 layout; on version 4 it returns 0, which looks the same as a
   ''' real 0 from a version 5 table.
   ''' </summary>
   Public ReadOnly Property Allow_Weight As Byte
      Get
         If Table_Version = 5 Then
            Return _HotKeys_StructVer5.Allow_Weight
         End If
         Return 0
      End Get
   End Property

   ''' <summary>
   ''' Version 5 only; 0 on any other version.
   ''' </summary>
   Public ReadOnly Property Weight_Day As Byte
      Get
         If Table_Version = 5 Then
            Return _HotKeys_StructVer5.Weight_Day
         End If
         Return 0
      End Get
   End Property

   ''' <summary>
   ''' Version 5 only; 0 on any other version.
   ''' </summary>
   Public ReadOnly Property Weight_Cycle_Size As Byte
      Get
         If Table_Version = 5 Then
            Return _HotKeys_StructVer5.Weight_Cycle_Size
         End If
         Return 0
      End Get
   End Property

   ''' <summary>
   ''' Links the related screen objects and prepares the version-specific struct; ReadData needs
   ''' _HotKeyFlag from here whenever m_boolPlatinumVersion301AndUp is False.
   ''' </summary>
   Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
      ' The base call comes first, so the code below works on _RelatedObjects and the version
      ' flags as the base leaves them.
      MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

      ' The removal runs before the scan below, so the name match there sees the list as it is
      ' after removal.
      If m_boolPlatinumVersion301AndUp Then
         ' Remove relation to HotKeys Flag from the related tables
         RemoveUnUsedRelatedTables("HotKeyFlag")
      End If
      ' Assign appropriate object to underlying related object
      For j = 0 To _RelatedObjects.Count - 1
         ' GetType().Name is the bare type name without namespace, so a subclass of MainScreen,
         ' Setup or HotKeyFlag has a different name and is skipped.
         Dim RelatedObjectName As String = _RelatedObjects(j).GetType().Name
         If RelatedObjectName = "MainScreen" Then
            _MainScreen = _RelatedObjects(j)
         ElseIf RelatedObjectName = "Setup" Then
            _Setup = _RelatedObjects(j)
         ElseIf RelatedObjectName = "HotKeyFlag" Then
            _HotKeyFlag = _RelatedObjects(j)
            ' If two objects share a matched type name, the later one overwrites the earlier and
            ' the last match wins, for the object and for this index alike.
            _HotKeyFlagIndex = j
         End If
      Next j

      ' Only the struct for the current version is initialized; for a version other than 4 or 5
      ' neither is, and CopyData also does nothing.
      If Table_Version = 4 Then
         _HotKeys_Struct.Initialize()
      ElseIf Table_Version = 5 Then
         _HotKeys_StructVer5.Initialize()
      End If
   End Sub

   ''' <summary>
   ''' Returns False as soon as the HotKeyFlag read or transmit fails; otherwise returns whatever
   ''' the base ReadData returns.
   ''' </summary>
   Public Overrides Function ReadData(Primery As Byte, Secondery As Byte, offset As UInt16) As Boolean
      ' Controller and secondary addresses are stored before any I/O, so they are in place even
      ' when the method returns early.
      m_intControllerID = Primery
      curr_secondery = Secondery

      ' Backward read compatibility
      If m_boolPlatinumVersion301AndUp = False Then
         ' The command must receive the flag to read
         _HotKeyFlag.flag = 1
         ' The flag object is read first; only when that read succeeds are its values packed and
         ' sent.
         If _HotKeyFlag.ReadData(Primery, Secondery, offset) Then
            ' Packs the flag object's properties, including flag = 1 set above, into its byte
            ' buffer so TransmitData sends current values.
            _HotKeyFlag.CopyData(DataDirection.FromObjectPropertiesToByteArray)
            ' A failed transmit ends the read here, and the hot-key table itself is never
            ' requested.
            If _HotKeyFlag.TransmitData(Primery, Secondery) = False Then
               Return False
            End If
         Else
            ' A failed flag read also aborts before the base read.
            Return False
         End If
      End If
      ' Reached directly when m_boolPlatinumVersion301AndUp is True, or after the flag read and
      ' transmit both succeed.
      Return MyBase.ReadData(Primery, Secondery, offset)
   End Function

   ''' <summary>
   ''' DataDirection decides whether conv_buf is unpacked into the struct or the struct is packed
   ''' into conv_buf; one call sequence serves both ways.
   ''' </summary>
   Public Overrides Sub CopyData(data_direction As DataDirection)
      ' Any Table_Version other than 4 or 5 leaves both conv_buf and the structs untouched.
      If Table_Version = 4 Then
         CopyDataVer4(data_direction)
      ElseIf Table_Version = 5 Then
         CopyDataVer5(data_direction)
      End If
   End Sub

   Private Sub CopyDataVer4(data_direction As DataDirection)
      ' The cursor starts at 1, not 0, so the first field maps to conv_buf(1); the call order
      ' below fixes the byte layout, so fields must not be reordered.
      Dim i As Integer = 1
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Pre_Min_Level, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Pre_Max_Level, data_direction, i)
      ' The two silo status values come right after the two level bytes.
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Silo_Status(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Silo_Status(1), data_direction, i)
      ' Curtains go row by row: (0,0), (0,1), (1,0) through (6,1), 14 values in all.
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(0, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(0, 1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(1, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(1, 1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(2, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(2, 1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(3, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(3, 1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(4, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(4, 1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(5, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(5, 1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(6, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Curtain(6, 1), data_direction, i)
      ' The Short settings start after the last curtain pair, in the same order as the properties
      ' above.
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Low_Alarm, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.High_Alarm, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Pre_Heat_Temp, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Pre_Tunnel_Temp, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Std_Tunnel_Temp_On, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Std_Tunnel_Temp_Off, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Std_natural_Temp_On, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Std_natural_Temp_Off, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Std_Target_Humidity, data_direction, i)
      ' Four brood temperatures, then four MinVent values.
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Brood_Temp(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Brood_Temp(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Brood_Temp(2), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Brood_Temp(3), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.MinVent(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.MinVent(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.MinVent(2), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.MinVent(3), data_direction, i)
      ' Bird_Ref has two entries in the layout, while the three arrays after it have three each.
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Bird_Ref(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Bird_Ref(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Bird_Average(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Bird_Average(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Bird_Average(2), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Bird_Last(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Bird_Last(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Bird_Last(2), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Bird_Count(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Bird_Count(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Bird_Count(2), data_direction, i)
      ' The silo readings close the layout: A2D, then zero, then weight, two each.
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Silo_A2D(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Silo_A2D(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Silo_Zero(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Silo_Zero(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Silo_Weight(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_Struct.Silo_Weight(1), data_direction, i)
   End Sub

   Private Sub CopyDataVer5(data_direction As DataDirection)
      ' Same start at index 1 as version 4; up to the last curtain pair the sequence matches
      ' CopyDataVer4 exactly.
      Dim i As Integer = 1
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Pre_Min_Level, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Pre_Max_Level, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Silo_Status(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Silo_Status(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(0, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(0, 1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(1, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(1, 1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(2, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(2, 1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(3, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(3, 1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(4, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(4, 1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(5, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(5, 1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(6, 0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Curtain(6, 1), data_direction, i)
      ' The four version 5 bytes sit here, between Curtain(6, 1) and Low_Alarm, so from Low_Alarm
      ' on every field lies four places further along than in version 4.
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Allow_Weight, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Weight_Day, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Weight_Cycle_Size, data_direction, i)
      ' Dummy is copied in sequence though no property exposes it; since every field goes through
      ' the shared cursor i, dropping this call would move Low_Alarm and all later fields.
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Dummy, data_direction, i)
      ' From here to the end the order matches CopyDataVer4 field for field.
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Low_Alarm, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.High_Alarm, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Pre_Heat_Temp, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Pre_Tunnel_Temp, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Std_Tunnel_Temp_On, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Std_Tunnel_Temp_Off, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Std_natural_Temp_On, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Std_natural_Temp_Off, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Std_Target_Humidity, data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Brood_Temp(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Brood_Temp(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Brood_Temp(2), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Brood_Temp(3), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.MinVent(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.MinVent(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.MinVent(2), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.MinVent(3), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Bird_Ref(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Bird_Ref(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Bird_Average(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Bird_Average(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Bird_Average(2), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Bird_Last(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Bird_Last(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Bird_Last(2), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Bird_Count(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Bird_Count(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Bird_Count(2), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Silo_A2D(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Silo_A2D(1), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Silo_Zero(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Silo_Zero(1), data_direction, i)
      ' Silo weights end the version 5 layout, as they do in version 4.
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Silo_Weight(0), data_direction, i)
      Utilities.ElementConverterA(conv_buf, _HotKeys_StructVer5.Silo_Weight(1), data_direction, i)
   End Sub

   ''' <summary>
   ''' The body is empty, so this function always returns False, the Boolean default.
   ''' </summary>
   Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

   End Function

   ''' <summary>
   ''' No-op; this table sets up no rows or columns.
   ''' </summary>
   Public Overrides Sub SetRowsAndColsNum()

   End Sub

   ''' <summary>
   ''' No-op; nothing is copied into a data table.
   ''' </summary>
   Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

   End Sub

   ''' <summary>
   ''' No-op, so AbortTransmit is left as the caller passed it.
   ''' </summary>
   Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

   End Sub
   ''' <summary>
   ''' No-op; no cell value is checked.
   ''' </summary>
   Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)

   End Sub

End Class
