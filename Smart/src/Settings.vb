' Moves the controller's settings table between conv_buf and the m_structSettings structure, in
' the direction given to CopyData. CopyData stores that direction and then calls a chain of Copy
' methods. Each of them hands conv_buf, one field, the direction and a shared index to
' Utilities.ElementConverterA. The index is passed ByRef through every Copy method, so the
' position reached in one block carries into the next. Because of this, the order and presence of
' the calls define the buffer layout. Which calls run depends on a TRIAC analog output,
' Table_Version, the smart type and the controller's minor version.
Imports DalnoMex

Partial Public Class Settings
    Inherits cSmartTable


    Private Const ParamNameColumn As Byte = 2
    ''' <summary>
    ''' The single structure that every Copy method reads from or writes into, depending on
    ''' m_enumDataDirection.
    ''' </summary>
    Private m_structSettings As New structSettings

    Private m_dgt As DalnoMex.datagridTable

    Protected header_rows() As Byte
    Protected header_rows_list As New List(Of Integer)
    Protected combo_rows As List(Of Object) = New List(Of Object)
    Protected Decimal_rows As List(Of Object) = New List(Of Object)

    ''' <summary>
    ''' Holds the direction read by every Copy method. It starts as RecToPC and is overwritten by
    ''' each CopyData call, so a Copy method called directly uses whatever direction was set last.
    ''' </summary>
    Private m_enumDataDirection As DalnoMex.DataDirection = DalnoMex.DataDirection.RecToPC

    Private m_intHeaderRowIndex As Integer
    Private m_intRowIndex As Integer = 0
    Private m_intDecimalRowIndex As Integer
    Private m_intMinValue As Object
    Private m_intMaxValue As Object
    Private m_intValue As Object
    ''' <summary>
    ''' Choices for the sensor selection. InitializeTable fills it with the average and sensors 1
    ''' and 2, giving three entries, and adds a fourth only when sensor 3 is configured as a
    ''' temperature sensor.
    ''' </summary>
    Private m_listStrSensor3Combo As New List(Of String)
    Private NUM_OF_ROW_FOR_CYCLE_AND_CURVE As Byte

    ''' <summary>
    ''' Sets the table's command ID and record size. It also hides column headers and disables
    ''' send-to before any initialization runs.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 26
        _ShowColumnsHeader = False
        enable_send_to = False
        m_intRecordSize = 1
    End Sub
    ''' <summary>
    ''' Calls the base initialization first, so that Language and m_enumTemperatureSensor3Function
    ''' are used after the base class has handled the preferences and related objects.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The list is appended to rather than replaced. Its contents therefore accumulate across
        ' calls to this method.
        m_listStrSensor3Combo.AddRange({Language("SM_Average"), Language("SM_Sensor") & " 1", Language("SM_Sensor") & " 2"})
        If m_enumTemperatureSensor3Function = Global.Smart.TemperatureSensor3Function.AsTemperatureSensor3 Then
            m_listStrSensor3Combo.Add(Language("SM_Sensor") & " 3")
        End If
        ' Each label joins two localized words with a space, for example the temperature word
        ' followed by the on word.
        m_strTempOn = Language("SM_Temperature") & " " & Language("SM_On")
        m_strTempOff = Language("SM_Temperature") & " " & Language("SM_Off")
        m_strFromDay = (Language("SM_From") & " " & Language("SM_Day"))
        m_strToDay = (Language("SM_To") & " " & Language("SM_Day"))
        m_strFromTime = (Language("SM_From") & " " & Language("SM_Time"))
        m_strToTime = (Language("SM_To") & " " & Language("SM_Time"))
        ' The unit suffixes start with a space and are wrapped in parentheses, ready to be
        ' appended after a parameter name.
        m_strDegree = " (" & Language("SM_Degree") & ")"
        m_strSec = " (" & Language("SM_Sec") & ")"

    End Sub
    ''' <summary>
    ''' Fills or reads the buffer block by block. The block order here is the layout, so moving,
    ''' adding or skipping a call shifts every later block. The count starts at 1 and is shared by
    ''' reference with every Copy method.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1
        m_enumDataDirection = data_direction
        ' The TRIAC block is present only when a TRIAC output is configured. Version 1 tables
        ' always use the flat layout, and later versions use the per-speed layout for Snail, Snake
        ' and Italy.
        If Me.m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.TRIAC) Then
            Select Case Table_Version
                Case 1
                    CopyTriacData(index)
                Case Else
                    Select Case m_enumSmartType
                        Case Is = SmartType.Snail, SmartType.Snake, SmartType.Italy
                            CopyTriacDataBySpeed(index)
                        Case Else
                            CopyTriacData(index)
                    End Select

            End Select


        End If

        ' The variable fan block is always present, choosing between flat and per-speed layouts
        ' the same way as the TRIAC block. Example: Table_Version 2, Snake, minor version 5 and
        ' m_boolIsTriac False runs CopyVarFanDataBySpeed and then CopyVarFan2DataBySpeed.
        Select Case Table_Version
            Case 1
                CopyVarFanData(index)
            Case Else
                Select Case m_enumSmartType
                    Case Is = SmartType.Snail, SmartType.Snake, SmartType.Italy
                        CopyVarFanDataBySpeed(index)
                        ' The second per-speed fan block exists only from minor version 5 upward,
                        ' and only when m_boolIsTriac is False. Otherwise the heating block
                        ' follows the first fan block directly.
                        If ControllerVersionMinor >= 5 And Not m_boolIsTriac Then
                            CopyVarFan2DataBySpeed(index)
                        End If
                    Case Else
                        CopyVarFanData(index)
                End Select

        End Select
        ' These remaining blocks run unconditionally and in this fixed order for every version and
        ' smart type.
        CopyVarHeatData(index)
        CopyMVFansData(index)
        CopyOnOffFansData(index)
        CopyCoolingData(index)
        CopyRoomHeatData(index)
        CopyFloorHeatData(index)
        CopyCurtainData(index)
        CopyNaturalData(index)
        CopyTimerData(index)
        CopyInletData(index)
        CopyLightData(index)
    End Sub
    ''' <summary>
    ''' Flat TRIAC layout: eight single elements in this order, with a single min and max.
    ''' </summary>
    Public Sub CopyTriacData(ByRef index As Integer)
        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSetting.Diff, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSetting.Band_Width, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSetting.MV_Off, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSetting.Volt_Min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSetting.Volt_Max, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSetting.min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSetting.max, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSetting.MV_FromDay, m_enumDataDirection, index)
    End Sub
    ''' <summary>
    ''' Per-speed TRIAC layout: five scalars, then all four min values, then all four max values,
    ''' then MV_FromDay. That makes fourteen elements, against eight in the flat layout.
    ''' </summary>
    Public Sub CopyTriacDataBySpeed(ByRef index As Integer)
        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSettingBySpeed.Diff, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSettingBySpeed.Band_Width, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSettingBySpeed.MV_Off, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSettingBySpeed.Volt_Min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSettingBySpeed.Volt_Max, m_enumDataDirection, index)
        ' All mins come before all maxes rather than interleaving them per speed. Element order
        ' must match the buffer exactly.
        For fan_num As Byte = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSettingBySpeed.min(fan_num), m_enumDataDirection, index)
        Next
        For fan_num As Byte = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSettingBySpeed.max(fan_num), m_enumDataDirection, index)
        Next

        Utilities.ElementConverterA(conv_buf, m_structSettings.TriacSettingBySpeed.MV_FromDay, m_enumDataDirection, index)
    End Sub
    ''' <summary>
    ''' Flat variable fan layout, the same eight fields in the same order as the flat TRIAC block.
    ''' </summary>
    Public Sub CopyVarFanData(ByRef index As Integer)

        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSetting.Diff, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSetting.Band_Width, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSetting.MV_Off, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSetting.Volt_Min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSetting.Volt_Max, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSetting.min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSetting.max, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSetting.MV_FromDay, m_enumDataDirection, index)
        ' When no TRIAC output exists, each TRIAC field is passed to ElementConverterB with the
        ' shared index but without conv_buf or the direction. This happens only on this flat path,
        ' not on the per-speed path.
        If Not Me.m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.TRIAC) Then
            Utilities.ElementConverterB(m_structSettings.TriacSetting.Diff, index)
            Utilities.ElementConverterB(m_structSettings.TriacSetting.Band_Width, index)
            Utilities.ElementConverterB(m_structSettings.TriacSetting.MV_Off, index)
            Utilities.ElementConverterB(m_structSettings.TriacSetting.Volt_Min, index)
            Utilities.ElementConverterB(m_structSettings.TriacSetting.Volt_Max, index)
            Utilities.ElementConverterB(m_structSettings.TriacSetting.min, index)
            Utilities.ElementConverterB(m_structSettings.TriacSetting.max, index)
            Utilities.ElementConverterB(m_structSettings.TriacSetting.MV_FromDay, index)
        End If
    End Sub
    ''' <summary>
    ''' Per-speed variable fan layout: five scalars, four mins, four maxes, then MV_FromDay.
    ''' </summary>
    Public Sub CopyVarFanDataBySpeed(ByRef index As Integer)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.Diff, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.Band_Width, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.MV_Off, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.Volt_Min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.Volt_Max, m_enumDataDirection, index)
        For fan_num As Byte = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.min(fan_num), m_enumDataDirection, index)
        Next
        For fan_num As Byte = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.max(fan_num), m_enumDataDirection, index)
        Next
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFanSettingBySpeed.MV_FromDay, m_enumDataDirection, index)
    End Sub
    ''' <summary>
    ''' Same fourteen-element layout as CopyVarFanDataBySpeed, applied to the second variable fan.
    ''' CopyData calls it only under the minor-version and m_boolIsTriac condition.
    ''' </summary>
    Public Sub CopyVarFan2DataBySpeed(ByRef index As Integer)

        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.Diff, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.Band_Width, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.MV_Off, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.Volt_Min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.Volt_Max, m_enumDataDirection, index)
        For fan_num As Byte = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.min(fan_num), m_enumDataDirection, index)
        Next
        For fan_num As Byte = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.max(fan_num), m_enumDataDirection, index)
        Next
        Utilities.ElementConverterA(conv_buf, m_structSettings.VarFan2SettingBySpeed.MV_FromDay, m_enumDataDirection, index)
    End Sub
    ''' <summary>
    ''' Variable heat differs from the fan blocks. It has separate on and off differentials,
    ''' includes a Sensor field before min and max, and has no MV_Off or MV_FromDay.
    ''' </summary>
    Public Sub CopyVarHeatData(ByRef index As Integer)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.Diff_On, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.Diff_Off, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.Band_Width, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.Volt_Min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.Volt_Max, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.Sensor, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.VariableHeatsetting.max, m_enumDataDirection, index)
    End Sub
    ''' <summary>
    ''' Covers two fans, and each fan's four fields are interleaved. The order is fan 0's MV_Off,
    ''' TemperatureOn, TemperatureOff and FromDay, then the same four for fan 1, for eight elements
    ''' in total.
    ''' </summary>
    Public Sub CopyMVFansData(ByRef index As Integer)
        For fan_number As Integer = 0 To 1
            Utilities.ElementConverterA(conv_buf, m_structSettings.MvFanSetting(fan_number).MV_Off, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.MvFanSetting(fan_number).TemperatureOn, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.MvFanSetting(fan_number).TemperatureOff, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.MvFanSetting(fan_number).FromDay, m_enumDataDirection, index)
        Next
    End Sub
    ''' <summary>
    ''' Covers eight fans with an on and off temperature each, interleaved per fan, giving sixteen
    ''' elements.
    ''' </summary>
    Public Sub CopyOnOffFansData(ByRef index As Integer)
        For fan_number As Integer = 0 To 7
            Utilities.ElementConverterA(conv_buf, m_structSettings.OnOffFanSetting(fan_number).Temp_On, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.OnOffFanSetting(fan_number).Temp_Off, m_enumDataDirection, index)
        Next
    End Sub
    ''' <summary>
    ''' A single cooling block of five elements. On_Sec and Off_Sec follow the humidity target.
    ''' </summary>
    Public Sub CopyCoolingData(ByRef index As Integer)
        Utilities.ElementConverterA(conv_buf, m_structSettings.CoolingSetting.Temp_On, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.CoolingSetting.Temp_Off, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.CoolingSetting.To_Hum, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.CoolingSetting.On_Sec, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.CoolingSetting.Off_Sec, m_enumDataDirection, index)

    End Sub

End Class
