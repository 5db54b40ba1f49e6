''' <summary>
''' Data structures of the Ralsator tables that the table files use; layouts follow the
''' CopyData order of the table that uses each one. VBFixedArray values are upper bounds and the
''' arrays stay Nothing until Initialize/init is called.
''' </summary>
Structure BirdScale_Struct
    <VBFixedArray(1)> Dim Range() As Byte
    Sub Initialize()
        ReDim Range(1)
    End Sub
End Structure

''' <summary>One light program line (Light.vb): four relays, four dimmer intensities, day and start.</summary>
Friend Structure Light_Struct
    <VBFixedArray(3)> Dim Relay() As Byte
    <VBFixedArray(3)> Dim Intens() As Byte
    Dim Day As Short
    Dim start As Short
    Sub Initialize()
        ReDim Relay(3)
        ReDim Intens(3)
    End Sub
End Structure

''' <summary>Nipple flushing: seven days and ten line orders.</summary>
Public Structure Sys_NippleFlushing_Struct
    <VBFixedArray(6)> Public Day() As Byte
    <VBFixedArray(9)> Public Order() As Byte
    Public dummy As Byte
    Public Sub Initialize()
        ReDim Day(6)
        ReDim Order(9)
    End Sub
End Structure

''' <summary>Hot keys, version 5: HotKeys_Struct with three weighing bytes and Dummy after the curtains.</summary>
Structure HotKeys_StructVer5
    Dim Pre_Min_Level As Byte
    Dim Pre_Max_Level As Byte
    <VBFixedArray(1)> Dim Silo_Status() As Byte
    <VBFixedArray(6, 1)> Dim Curtain(,) As Byte
    Dim Allow_Weight As Byte
    Dim Weight_Day As Byte
    Dim Weight_Cycle_Size As Byte
    Dim Dummy As Byte
    Dim Low_Alarm As Short
    Dim High_Alarm As Short
    Dim Pre_Heat_Temp As Short
    Dim Pre_Tunnel_Temp As Short
    Dim Std_Tunnel_Temp_On As Short
    Dim Std_Tunnel_Temp_Off As Short
    Dim Std_natural_Temp_On As Short
    Dim Std_natural_Temp_Off As Short
    Dim Std_Target_Humidity As Short
    <VBFixedArray(3)> Dim Brood_Temp() As Short
    <VBFixedArray(3)> Dim MinVent() As Short
    <VBFixedArray(1)> Dim Bird_Ref() As UShort
    <VBFixedArray(2)> Dim Bird_Average() As UShort
    <VBFixedArray(2)> Dim Bird_Last() As UShort
    <VBFixedArray(2)> Dim Bird_Count() As UShort
    <VBFixedArray(1)> Dim Silo_A2D() As UShort
    <VBFixedArray(1)> Dim Silo_Zero() As UShort
    <VBFixedArray(1)> Dim Silo_Weight() As UShort

    Public Sub Initialize()
        ReDim Silo_Status(1)
        ReDim Curtain(6, 1)
        ReDim Brood_Temp(3)
        ReDim MinVent(3)
        ReDim Bird_Ref(1)
        ReDim Bird_Average(2)
        ReDim Bird_Last(2)
        ReDim Bird_Count(2)
        ReDim Silo_A2D(1)
        ReDim Silo_Zero(1)
        ReDim Silo_Weight(1)
    End Sub
End Structure

''' <summary>Static pressure set points of the newer layout: minimum ventilation (two stages), tunnel and attic.</summary>
Friend Structure New_PressureStandard_Struct
    Structure MV_Pressure_Struct
        <VBFixedArray(1)> Dim LowTarget() As Single
        <VBFixedArray(1)> Dim HighTarget() As Single
        Dim LowAlarm As Single
        Dim HighAlarm As Single
    End Structure
    Structure Tunnel_Pressure_Struct
        Dim LowTarget As Single
        Dim HighTarget As Single
        Dim LowAlarm As Single
        Dim HighAlarm As Single
    End Structure
    Structure Attic_Pressure_Struct
        Dim LowTarget As Single
        Dim HighTarget As Single
    End Structure
    Dim mv_pressure As MV_Pressure_Struct
    Dim tunnel_pressure As Tunnel_Pressure_Struct
    Dim attic_pressure As Attic_Pressure_Struct
    Sub init()
        ReDim mv_pressure.LowTarget(1)
        ReDim mv_pressure.HighTarget(1)
    End Sub
End Structure

''' <summary>
''' Receive-once block, version 9 (ReciveOnse.vb): units, vent mode, 80 relay functions (1-based),
''' eight analog output functions, then the relay cards and pressure. Held as Object by the table,
''' so it is a class: late-bound writes must reach the one instance.
''' </summary>
Friend Class ReciveOnse_Struct
    Public Temp_Unit As Byte
    Public Weight_Unit As Byte
    Public Length_Unit As Byte
    Public Capacity_unit As Byte
    Public Pressure_Unit As Byte
    Public Vent_Mode As Byte
    Public Growing_Zone As Byte
    Public C_Natural As Byte
    Public C_Tunnel As Byte
    Public Relay_Func(80) As Byte
    Public ana_out_func(7) As Byte
    Public empte_house As Byte
    Public Dummy As Byte
    Public zero_pressure As Single
    Public relay_cards(16) As Byte
    Public Pressure As Single
    Public reminder As Single
    Public temp As Short
End Class

''' <summary>Receive-once block, version 10: the PCI card layout and thermostat temperature replace the relay cards.</summary>
Friend Class ReciveOnse_Struct_Ver10
    Inherits ReciveOnse_Struct
    Public pci As modConsts.PCI
    Public thermostat_temp As Short
    Public Sub New(ByVal version As TableVersion)
        pci.init(version)
    End Sub
End Class
