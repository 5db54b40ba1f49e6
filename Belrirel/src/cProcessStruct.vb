' Declares two data structures with no methods of their own: one carries a list of names, and the
' other carries an integer command choice for each device in the normal state and at levels 1 to
' 3. Both are value types, so assigning one to another copies every field, but the Name array is
' copied only as a reference, so both copies then share the same elements.
Imports Belrirel.Belrirel

''' <summary>
''' Name is Nothing until it is sized with ReDim.
''' </summary>
Public Structure cProgramsNames
    ''' <summary>
    ''' Until it is sized, reading Length or any index of Name throws NullReferenceException; a
    ''' later ReDim without Preserve discards the entries already stored.
    ''' </summary>
    Public Name() As String
End Structure

''' <summary>
''' Holds one selected command per device for the normal state and for levels 1 to 3. Every device
''' follows the same four-field pattern, so a new device needs all four fields.
''' </summary>
Public Structure cSelectedCommands
    ''' <summary>
    ''' A newly declared cSelectedCommands has every field at 0, and nothing here limits a field to
    ''' any range. With 16 devices of four Integer fields each, it holds 64 fields (256 bytes), all
    ''' copied whenever it is passed ByVal.
    ''' </summary>
    Public CO2Normal As Integer
    Public CO2Level1 As Integer
    Public CO2Level2 As Integer
    Public CO2Level3 As Integer

    Public FanSupplyNormal As Integer
    Public FanSupplyLevel1 As Integer
    Public FanSupplyLevel2 As Integer
    Public FanSupplyLevel3 As Integer

    Public FanExhaust1Normal As Integer
    Public FanExhaust1Level1 As Integer
    Public FanExhaust1Level2 As Integer
    Public FanExhaust1Level3 As Integer

    Public FanExhaust2Normal As Integer
    Public FanExhaust2Level1 As Integer
    Public FanExhaust2Level2 As Integer
    Public FanExhaust2Level3 As Integer

    Public MainVentNormal As Integer
    Public MainVentLevel1 As Integer
    Public MainVentLevel2 As Integer
    Public MainVentLevel3 As Integer

    Public VentFloorNormal As Integer
    Public VentFloorLevel1 As Integer
    Public VentFloorLevel2 As Integer
    Public VentFloorLevel3 As Integer

    Public TunnelVent1Normal As Integer
    Public TunnelVent1Level1 As Integer
    Public TunnelVent1Level2 As Integer
    Public TunnelVent1Level3 As Integer

    Public TunnelVent2Normal As Integer
    Public TunnelVent2Level1 As Integer
    Public TunnelVent2Level2 As Integer
    Public TunnelVent2Level3 As Integer

    Public CycleFanNormal As Integer
    Public CycleFanLevel1 As Integer
    Public CycleFanLevel2 As Integer
    Public CycleFanLevel3 As Integer

    Public HeaterCoolingNormal As Integer
    Public HeaterCoolingLevel1 As Integer
    Public HeaterCoolingLevel2 As Integer
    Public HeaterCoolingLevel3 As Integer

    Public MixValve1Normal As Integer
    Public MixValve1Level1 As Integer
    Public MixValve1Level2 As Integer
    Public MixValve1Level3 As Integer

    Public MixValve2Normal As Integer
    Public MixValve2Level1 As Integer
    Public MixValve2Level2 As Integer
    Public MixValve2Level3 As Integer

    Public Mist_on_offNormal As Integer
    Public Mist_on_offLevel1 As Integer
    Public Mist_on_offLevel2 As Integer
    Public Mist_on_offLevel3 As Integer

    Public Cool_AirNormal As Integer
    Public Cool_AirLevel1 As Integer
    Public Cool_AirLevel2 As Integer
    Public Cool_AirLevel3 As Integer

    Public EldersCurtainNormal As Integer
    Public EldersCurtainLevel1 As Integer
    Public EldersCurtainLevel2 As Integer
    Public EldersCurtainLevel3 As Integer

    ''' <summary>
    ''' Fields are matched by name rather than by position, so reordering these groups changes only
    ''' the field layout.
    ''' </summary>
    Public PigsCurtainNormal As Integer
    Public PigsCurtainLevel1 As Integer
    Public PigsCurtainLevel2 As Integer
    Public PigsCurtainLevel3 As Integer
End Structure
