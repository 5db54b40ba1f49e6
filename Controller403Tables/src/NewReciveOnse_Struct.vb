''' <summary>
''' Receive-once block of the 4.03 tables (4.03_Recive_Onse.vb CopyData order): units, vent mode,
''' 80 relay functions (1-based), eight analog output functions, feed cycle, scale mode, curve
''' selector, the PCI card layout, thermostat temperature, zero pressure and reminder. Held as
''' Object by the table, so it is a class: late-bound writes must reach the one instance.
''' </summary>
Friend Class NewReciveOnse_Struct
    Public Temp_Unit As Byte
    Public Weight_Unit As Byte
    Public Length_Unit As Byte
    Public Capacity_unit As Byte
    Public Pressure_Unit As Byte
    Public Vent_Mode As Byte
    Public Growing_Zone As Byte
    Public MinimumVent As Byte
    Public C_Natural As Byte
    Public C_Tunnel As Byte
    Public Relay_Func(80) As Byte
    Public ana_out_func(7) As Byte
    Public empte_house As Byte
    Public FeedCycle As Byte
    Public ScaleMode As Byte
    Public CurveSelector As Byte
    Public pci As Ralsator.modConsts.PCI
    Public thermostat_temp As Short
    Public zero_pressure As Single
    Public reminder As Single
    Public relay_cards(16) As Byte
    Public temp As Short
End Class

''' <summary>Version 13: LevelControl sits between the card layout and thermostat_temp.</summary>
Friend Class ReceiveOnceLevelControl
    Inherits NewReciveOnse_Struct
    Public LevelControl As Short
End Class
