''' <summary>
''' Three structures describe the same main-screen record in successive layouts: a base form, a
''' Ver_3 form and a Ver_8 form. Each holds alarm state, byte flags, Int16 readings and Single
''' supply values in declaration order. The VBFixedArray attributes fix each array's upper bound, so
''' Visual Basic file routines such as FileGet and FilePut read and write a constant record size.
''' Each Initialize must run before such use, because array fields start as Nothing and are only
''' allocated by its ReDim calls, which repeat the attribute bounds.
''' </summary>
Public Structure MainScreen_Struct
    Dim Net_Alarm As SolnoLio.NetAlarm_Struct

    Dim Status As Byte
    Dim Broodin_zone As Byte
    Dim Vent_Mode As Byte
    Dim Vent_Stage_Pre As Byte
    Dim Cycle As Byte
    ''' <summary>
    ''' VBFixedArray(3) sets upper bound 3, so Light holds four elements, indices 0 through 3. The
    ''' same bound-plus-one rule gives every array here its length; for example, Outputs holds 81
    ''' bytes and Feed_Inv holds two Singles.
    ''' </summary>
    <VBFixedArray(3)> Dim Light() As Byte                      '3 Byte
    <VBFixedArray(6)> Dim Curtains() As Byte                   '6 Byte
    <VBFixedArray(80)> Dim Outputs() As Byte                     '80 Byte
    ''' <summary>
    ''' Dummy is one padding byte in the record between Outputs and Day. Ver_3 drops it while adding
    ''' one Curtains element (7 plus 1 becomes 8 plus 0), so its byte count before Day is unchanged.
    ''' </summary>
    Dim Dummy As Byte
    Dim Day As Int16
    Dim Timer As Int16
    Dim Cycle_Time As Int16
    Dim Temp_Sensor As Int16                        'sensor num
    dim Number_Of_Weights As Int16
    Dim Temp_Offset As Int16
    Dim Set_Temp As Int16
    Dim Avg_Temp As Int16
    Dim House_Temp As Int16
    Dim Tunnel_Temp As Int16
    dim OutTemp As Int16
    <VBFixedArray(8)> Dim Temp_sensors() As Int16
    <VBFixedArray(1)> dim Emrg_Temp() As Int16
    <VBFixedArray(1)> dim Hum_Sensors() As Int16       '1=Intake Duct,2=Exit Duct
    dim Wind_Child_temp As Int16

    dim Pressure As Single
    dim target_Pressure As Single
    dim Feed_Suplly As Single
    dim Water_Suplly As Single
    dim Weight As Single
    <VBFixedArray(1)> dim Feed_Inv() As Single       '1=Feeding ,2=Emptying

    Public Sub Initialize()
        Net_Alarm.Initialize
        ' Each ReDim bound equals the field's VBFixedArray bound, so the allocated array has
        ' exactly the length the fixed layout declares.
        Redim Light(3)
        ReDim Curtains(6)
        redim Outputs(80)
        redim Temp_sensors(8)
        ReDim Emrg_Temp(1)
        ReDim Hum_Sensors(1)
        redim Feed_Inv(1)

    End Sub

End Structure

Public Structure MainScreen_Ver_3_Struct
    Dim Net_Alarm As SolnoLio.NetAlarm_Struct

    Dim Status As Byte
    Dim Broodin_zone As Byte
    Dim Vent_Mode As Byte
    Dim Vent_Stage_Pre As Byte
    Dim Cycle As Byte
    <VBFixedArray(3)> Dim Light() As Byte                      '3 Byte
    <VBFixedArray(7)> Dim Curtains() As Byte                   '7 Byte
    <VBFixedArray(80)> Dim Outputs() As Byte                     '80 Byte
   Dim Day As Int16
    Dim Timer As Int16
    Dim Cycle_Time As Int16
    Dim Temp_Sensor As Int16                        'sensor num
    dim Number_Of_Weights As Int16
    Dim Temp_Offset As Int16
    Dim Set_Temp As Int16
    Dim Avg_Temp As Int16
    Dim House_Temp As Int16
    Dim Tunnel_Temp As Int16
    dim OutTemp As Int16
    <VBFixedArray(8)> Dim Temp_sensors() As Int16
    <VBFixedArray(1)> dim Emrg_Temp() As Int16
    <VBFixedArray(1)> dim Hum_Sensors() As Int16       '1=Intake Duct,2=Exit Duct
    dim Wind_Child_temp As Int16

    dim Pressure As Single
    dim target_Pressure As Single
    dim Feed_Suplly As Single
    dim Water_Suplly As Single
    dim Weight As Single
    <VBFixedArray(1)> dim Feed_Inv() As Single       '1=Feeding ,2=Emptying

    Public Sub Initialize()
        Net_Alarm.Initialize
        Redim Light(3)
        ReDim Curtains(7)
        redim Outputs(80)
        redim Temp_sensors(8)
        ReDim Emrg_Temp(1)
        ReDim Hum_Sensors(1)
        redim Feed_Inv(1)
    End Sub

End Structure

Public Structure MainScreen_Ver_8_Struct
    Dim Net_Alarm As SolnoLio.NetAlarm_Struct

    Dim Status As Byte
    Dim Broodin_zone As Byte
    Dim Vent_Mode As Byte
    Dim Vent_Stage_Pre As Byte
    Dim Cycle As Byte
    <VBFixedArray(3)> Dim Light() As Byte                      '3 Byte
    <VBFixedArray(7)> Dim Curtains() As Byte                   '7 Byte
    <VBFixedArray(80)> Dim Outputs() As Byte                     '80 Byte
    ''' <summary>
    ''' Ver_8 adds Flock before Day, names the following field Time, widens Temp_Sensor to Int32 and
    ''' extends Temp_sensors to eighteen entries. Its records are therefore larger than Ver_3
    ''' records, and the two layouts cannot be read as each other.
    ''' </summary>
    Dim Flock As Int16
    Dim Day As Int16
    Dim Time As Int16
    Dim Cycle_Time As Int16
    Dim Temp_Sensor As Int32                        'sensor num
    dim Number_Of_Weights As Int16
    Dim Temp_Offset As Int16
    Dim Set_Temp As Int16
    Dim Avg_Temp As Int16
    Dim House_Temp As Int16
    Dim Tunnel_Temp As Int16
    dim OutTemp As Int16
    <VBFixedArray(17)> Dim Temp_sensors() As Int16
    <VBFixedArray(1)> dim Emrg_Temp() As Int16
    <VBFixedArray(1)> dim Hum_Sensors() As Int16       '1=Intake Duct,2=Exit Duct
    dim Wind_Child_temp As Int16

    dim Pressure As Single
    dim target_Pressure As Single
    dim Feed_Suplly As Single
    dim Water_Suplly As Single
    dim Weight As Single
    <VBFixedArray(1)> dim Feed_Inv() As Single       '1=Feeding ,2=Emptying

    Public Sub Initialize()
        Net_Alarm.Initialize
        Redim Light(3)
        ReDim Curtains(7)
        redim Outputs(80)
        ' Bound 17 mirrors the wider sensor array declared above; the other bounds repeat those of
        ' Ver_3.
        redim Temp_sensors(17)
        ReDim Emrg_Temp(1)
        ReDim Hum_Sensors(1)
        redim Feed_Inv(1)
    End Sub

End Structure
