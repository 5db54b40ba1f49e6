''' <summary>
''' Presents one settings page that gathers values from several related settings objects
''' (temperature curve, ventilation levels, stir fan, radiant heaters, curtain and attic levels)
''' into a two-column grid of labels and values, and writes edits back before they are sent.
''' InitializeTable picks the related objects by runtime type name according to MemoryVersion and
''' builds the fan and temperature-choice lists. SetRowsAndColsNum then sizes the grid,
''' PrepareGridForDisplay sets formats and combo boxes, and ConvertDataFromStructureToDataTable
''' fills the cells. UpdateStruct reads the grid back into the related objects, and TransmitData
''' copies each object's grid to its structure and sends the objects in a fixed order, stopping at
''' the first failure. Every method branches on the same version ranges (1 to 16, 17, 18 to 23, and
''' everything else), so the row layout must agree across all of them for any one version.
''' </summary>
Public Class Sys_TempAndTimerSetting
    Inherits Sys_RadiantHeaters

    ''' <summary>
    ''' Related radiant-heater object bound in InitializeTable. It is separate from the
    ''' Sys_RadiantHeaters state this instance inherits, and it is the one the other methods read,
    ''' write and transmit.
    ''' </summary>
    Private m_objSysRadiantHeaters As Sys_RadiantHeaters
    ''' <summary>
    ''' Supplies TunnelExitDelay for row 2 in every layout. It is bound in every version branch of
    ''' InitializeTable.
    ''' </summary>
    Private m_objSysVentilationLevels As Sys_VentilationLevels
    ''' <summary>
    ''' Its m_structSetStirFan fields fill rows 5 to 8 in every layout. It is bound in every version
    ''' branch.
    ''' </summary>
    Private m_objSysStirFan As Sys_StirFan
    ''' <summary>
    ''' Supplies rows 1 and 3. It is transmitted last, and its result becomes the return value of
    ''' TransmitData.
    ''' </summary>
    Private m_objSysTemperatureCurve As Sys_TemperatureCurve
    ''' <summary>
    ''' Curtain object behind rows 13 to 15. It is looked up only from version 17 on; no version 1
    ''' to 16 branch reads it.
    ''' </summary>
    Private m_objSysSTD_Curtain As Sys_STD_Curtain
    ''' <summary>
    ''' Attic settings used only by versions 1 to 16, where they fill rows 13 to 17.
    ''' </summary>
    Private m_objSysVentAndCurtainLevels As Sys_VentAndCurtainLevels
    ''' <summary>
    ''' Attic settings used only by version 17, where they fill rows 17 to 21.
    ''' </summary>
    Private m_objSysVentAndCurtainLevelsNew As Sys_VentAndCurtainLevelsNew 'P68
    ''' <summary>
    ''' Attic settings plus TempChoice for versions 18 to 23. TransmitData handles this object
    ''' through a Sys_VentAndCurtainLevelsNew variable.
    ''' </summary>
    Private m_objSysVentAndCurtainLevelsTableVer5 As Sys_VentAndCurtainLevelsTableVer5
    ''' <summary>
    ''' Attic settings plus TempChoice for every version outside the three named ranges.
    ''' </summary>
    Private m_objSysVentAndCurtainLevelsTableVer7 As Sys_VentAndCurtainLevelsTableVer7
    ''' <summary>
    ''' Maps device id to display text for the attic stop-fan combo. Insertion order fixes the combo
    ''' positions: UpdateStruct turns a selected index i into Keys(i), and
    ''' ConvertDataFromStructureToDataTable looks a stored id up by key. A stored id missing from
    ''' the dictionary therefore raises KeyNotFoundException on display.
    ''' </summary>
    Private m_listFans As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Texts for the temperature-choice combo. The stored TempChoice is used directly as the index
    ''' into this list.
    ''' </summary>
    Private m_strListTempChoice As New List(Of String) ' 23

    ''' <summary>
    ''' Runs the base initialisation first, then binds the related objects this page needs for the
    ''' current MemoryVersion and rebuilds both combo lists. Matching uses the exact runtime type
    ''' name, so an instance of a derived class is not picked up. When two objects share a name, the
    ''' later one in the list wins. Objects not named for the version are ignored, and their fields
    ''' keep whatever they held before.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Reused first for the tunnel-fan ids and then for the exhaust-fan ids.
        Dim lislstTmpBasedGroupFan As List(Of Integer)
        ' These four ranges are the same ones that TransmitData, PrepareGridForDisplay,
        ' ConvertDataFromStructureToDataTable and UpdateStruct branch on.
        Select Case MyBase.MemoryVersion
            Case 1 To 16
                ' Versions 1 to 16 bind the original attic object. The curtain object is not
                ' looked up for these versions.
                For i As Integer = 0 To _RelatedObjects.Count - 1
                    Select Case _RelatedObjects(i).GetType.Name
                        Case "Sys_VentilationLevels"
                            m_objSysVentilationLevels = _RelatedObjects(i)
                        Case "Sys_TemperatureCurve"
                            m_objSysTemperatureCurve = _RelatedObjects(i)
                        Case "Sys_StirFan"
                            m_objSysStirFan = _RelatedObjects(i)
                        Case "Sys_VentAndCurtainLevels"
                            m_objSysVentAndCurtainLevels = _RelatedObjects(i)
                        Case "Sys_RadiantHeaters"
                            m_objSysRadiantHeaters = _RelatedObjects(i)
                    End Select
                Next
            ' Version 17 adds the curtain object and takes its attic data from the New levels
            ' object.
            Case 17
                For i As Integer = 0 To _RelatedObjects.Count - 1
                    Select Case _RelatedObjects(i).GetType.Name
                        Case "Sys_TemperatureCurve"
                            m_objSysTemperatureCurve = _RelatedObjects(i)
                        Case "Sys_StirFan"
                            m_objSysStirFan = _RelatedObjects(i)
                        Case "Sys_RadiantHeaters"
                            m_objSysRadiantHeaters = _RelatedObjects(i)
                        Case "Sys_VentilationLevels"
                            m_objSysVentilationLevels = _RelatedObjects(i)
                        Case "Sys_STD_Curtain"
                            m_objSysSTD_Curtain = _RelatedObjects(i)
                        Case "Sys_VentAndCurtainLevelsNew"
                            m_objSysVentAndCurtainLevelsNew = _RelatedObjects(i)
                    End Select
                Next
            ' Versions 18 to 23 take their attic data and temperature choice from the version 5
            ' table object.
            Case 18 To 23
                For i As Integer = 0 To _RelatedObjects.Count - 1
                    Select Case _RelatedObjects(i).GetType.Name
                        Case "Sys_TemperatureCurve"
                            m_objSysTemperatureCurve = _RelatedObjects(i)
                        Case "Sys_StirFan"
                            m_objSysStirFan = _RelatedObjects(i)
                        Case "Sys_RadiantHeaters"
                            m_objSysRadiantHeaters = _RelatedObjects(i)
                        Case "Sys_VentilationLevels"
                            m_objSysVentilationLevels = _RelatedObjects(i)
                        Case "Sys_STD_Curtain"
                            m_objSysSTD_Curtain = _RelatedObjects(i)
                        Case "Sys_VentAndCurtainLevelsTableVer5"
                            m_objSysVentAndCurtainLevelsTableVer5 = _RelatedObjects(i)
                    End Select
                Next
            ' Any other MemoryVersion, above 23 or below 1, binds the version 7 table object.
            Case Else
                For i As Integer = 0 To _RelatedObjects.Count - 1
                    Select Case _RelatedObjects(i).GetType.Name
                        Case "Sys_TemperatureCurve"
                            m_objSysTemperatureCurve = _RelatedObjects(i)
                        Case "Sys_StirFan"
                            m_objSysStirFan = _RelatedObjects(i)
                        Case "Sys_RadiantHeaters"
                            m_objSysRadiantHeaters = _RelatedObjects(i)
                        Case "Sys_VentilationLevels"
                            m_objSysVentilationLevels = _RelatedObjects(i)
                        Case "Sys_STD_Curtain"
                            m_objSysSTD_Curtain = _RelatedObjects(i)
                        Case "Sys_VentAndCurtainLevelsTableVer7"
                            m_objSysVentAndCurtainLevelsTableVer7 = _RelatedObjects(i)
                    End Select
                Next
        End Select
        'fans
        m_listFans.Clear()
        ' The none entry goes in first, so it sits at combo index 0. Clearing beforehand keeps a
        ' repeated InitializeTable from hitting the duplicate-key exception of Dictionary.Add.
        m_listFans.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID, Language("PP_NONE"))

        ' Refilled in a fixed order, avg then attic, so index 0 means average and index 1 means
        ' attic for TempChoice.
        m_strListTempChoice.Clear()
        m_strListTempChoice.AddRange(New String() {Language("PP_AVG"), Language("PP_ATTIC")}) ' 23

        ' Tunnel fans follow the none entry. Each label is the group's display name, a space and
        ' the device number; a device numbered 3 shows the group name followed by " 3". An id that
        ' equals NONE_DEVICE_ID, or appears in both fan groups, makes Dictionary.Add throw
        ' ArgumentException.
        lislstTmpBasedGroupFan = New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", DalnoMex.TypeOfIO.DO_Type, True))
        For i As Integer = 0 To lislstTmpBasedGroupFan.Count - 1
            m_listFans.Add(lislstTmpBasedGroupFan(i), m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", DalnoMex.CARD_KIND.MOTOR_LOOPX) & " " &
                           m_objDevicesGroupsManager.DeviceNumber(lislstTmpBasedGroupFan(i)))
        Next

        ' Exhaust fans are appended after all tunnel fans, so their combo indices start at one
        ' plus the tunnel-fan count. With two tunnel fans, the first exhaust fan is index 3.
        lislstTmpBasedGroupFan = New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", DalnoMex.TypeOfIO.DO_Type, True))
        For i As Integer = 0 To lislstTmpBasedGroupFan.Count - 1
            m_listFans.Add(lislstTmpBasedGroupFan(i), m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", DalnoMex.CARD_KIND.MOTOR_LOOPX) & " " &
                           m_objDevicesGroupsManager.DeviceNumber(lislstTmpBasedGroupFan(i)))
        Next
    End Sub


    ''' <summary>
    ''' Calls the base TransmitData and ignores its result. Then, per version, it copies each
    ''' related object's grid into its structure and transmits the objects one by one with the same
    ''' Primery and offset. The first failed transmit returns False, and the objects after it are
    ''' not sent, although every copy has already run. If all earlier sends succeed, the temperature
    ''' curve's result is returned.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        MyBase.TransmitData(Primery, offset)
        Select Case MyBase.MemoryVersion
            ' Versions 1 to 16 send ventilation, stir fan and attic levels, then the curve. The
            ' related radiant-heater object is neither copied nor sent in this branch.
            Case 1 To 16
                m_objSysVentilationLevels.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                m_objSysStirFan.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                m_objSysTemperatureCurve.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                m_objSysVentAndCurtainLevels.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                ' The send order differs from the copy order above so that the temperature curve
                ' goes out last and decides the return value.
                If Not m_objSysVentilationLevels.TransmitData(Primery, offset) Then Return False
                If Not m_objSysStirFan.TransmitData(Primery, offset) Then Return False
                If Not m_objSysVentAndCurtainLevels.TransmitData(Primery, offset) Then Return False
                Return m_objSysTemperatureCurve.TransmitData(Primery, offset)
            Case 17 To 23
                ' Version 17 keeps its levels in the New table, versions 18 to 23 in the version 5
                ' table.
                Dim objLevels As Sys_VentAndCurtainLevelsNew = If(MyBase.MemoryVersion = 17, m_objSysVentAndCurtainLevelsNew, m_objSysVentAndCurtainLevelsTableVer5)
                ' All copies run before any send, so a failure part way through leaves every
                ' structure already updated from its grid.
                m_objSysRadiantHeaters.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                m_objSysVentilationLevels.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                m_objSysStirFan.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                m_objSysTemperatureCurve.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                objLevels.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                m_objSysSTD_Curtain.CopyData(DalnoMex.DataDirection.FromGridToStruct) 'P68
                ' Sends radiant heaters, ventilation, stir fan, the chosen levels object and the
                ' curtain, and finally the curve.
                If Not m_objSysRadiantHeaters.TransmitData(Primery, offset) Then Return False
                If Not m_objSysVentilationLevels.TransmitData(Primery, offset) Then Return False
                If Not m_objSysStirFan.TransmitData(Primery, offset) Then Return False
                If Not objLevels.TransmitData(Primery, offset) Then Return False
                If Not m_objSysSTD_Curtain.TransmitData(Primery, offset) Then Return False
                Return m_objSysTemperatureCurve.TransmitData(Primery, offset)
            ' Versions above 23, and any below 1, follow the same sequence, with the version 7
            ' table in place of the levels object.
            Case Else
                m_objSysRadiantHeaters.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                m_objSysVentilationLevels.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                m_objSysStirFan.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                m_objSysTemperatureCurve.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                m_objSysVentAndCurtainLevelsTableVer7.CopyData(DalnoMex.DataDirection.FromGridToStruct)
                m_objSysSTD_Curtain.CopyData(DalnoMex.DataDirection.FromGridToStruct) 'P68
                If Not m_objSysRadiantHeaters.TransmitData(Primery, offset) Then Return False
                If Not m_objSysVentilationLevels.TransmitData(Primery, offset) Then Return False
                If Not m_objSysStirFan.TransmitData(Primery, offset) Then Return False
                If Not m_objSysVentAndCurtainLevelsTableVer7.TransmitData(Primery, offset) Then Return False

                If Not m_objSysSTD_Curtain.TransmitData(Primery, offset) Then Return False

                Return m_objSysTemperatureCurve.TransmitData(Primery, offset)
        End Select
    End Function

    ''' <summary>
    ''' Aligns column 0 left and makes it read-only for the labels, and centres column 1 for the
    ''' values. Then, per version, it marks header rows, sets numeric formats and chooses which
    ''' value cells are combo boxes. Each ComboCellList assignment supplies one item in turn, so the
    ''' order here becomes the index that UpdateStruct reads from dg_display. Always returns True.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Declared as Byte, so the fan loops need m_listFans.Count - 1 to fit in 0 to 255. A
        ' larger bound cannot convert to Byte and raises OverflowException.
        Dim i As Byte
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' The label column cannot be edited; only column 1 carries values.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Select Case MyBase.MemoryVersion
            Case 1 To 16
                ' For versions 1 to 16, the stop/run combo sits at row 7 and the stop-fan combo at
                ' row 17, the last of 18 rows.
                dg_display.CellPresentation(7, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(17, 1) = New DataGridViewComboBoxCell

                ' Stop_Run0 is added before Stop_Run1, so combo indices 0 and 1 equal the
                ' StopContFlag values that ConvertDataFromStructureToDataTable shows as
                ' PP_Stop_Run followed by the flag.
                dg_display.ComboCellList(7, 1) = Language("PP_Stop_Run0")
                dg_display.ComboCellList(7, 1) = Language("PP_Stop_Run1")

                ' Fills the stop-fan combo in dictionary order, so position i matches
                ' m_listFans.Keys(i), which is the id UpdateStruct stores for that selection.
                For i = 0 To m_listFans.Count - 1
                    dg_display.ComboCellList(17, 1) = m_listFans(m_listFans.Keys(i))
                Next

                ' Header rows 0, 4, 9 and 12 split the page into blocks. Diff rows get one
                ' decimal; delays, durations and outputs get whole numbers.
                dg_display.SetRowAsHeader(0, 0)
                dg_display.CellFormat(1, 1) = "{0:0}" 'Sys_TempCurve.Min_Tun_Fan_On
                dg_display.CellFormat(2, 1) = "{0:0}" 'Sys_VentLevels.Tunnel_Exit_Delay 
                dg_display.CellFormat(3, 1) = "{0:0.0}" 'Sys_TempCurve.Non_Brood_diff 
                dg_display.SetRowAsHeader(4, 0)
                dg_display.CellFormat(5, 1) = "{0:0}" 'Sys_StirFan.DelayTime 
                dg_display.CellFormat(6, 1) = "{0:0}" 'Sys_StirFan.Duration 
                dg_display.CellFormat(8, 1) = "{0:0}" 'Sys_StirFan.Output
                dg_display.CellFormat(10, 1) = "{0:0.0}" 'Sys_RadiantHeaters.High_Rad_Diff 
                dg_display.SetRowAsHeader(9, 0)
                dg_display.CellFormat(11, 1) = "{0:0}" 'Sys_RadiantHeaters.Ignition_Rad_Time 
                dg_display.SetRowAsHeader(12, 0)
                dg_display.CellFormat(13, 1) = "{0:0.0}" 'Sys_VentAndCurtainLevels.AtticMinTemp 
                dg_display.CellFormat(14, 1) = "{0:0.0}" 'Sys_VentAndCurtainLevels.AtticMaxTemp 
                ' A clock-style pattern for the attic from and to times, whose values
                ' ConvertDataFromStructureToDataTable fills through FromNumToTime.
                dg_display.CellFormat(15, 1) = "{0:00:00}" 'Sys_VentAndCurtainLevels.AtticFromTime 
                dg_display.CellFormat(16, 1) = "{0:00:00}" 'Sys_VentAndCurtainLevels.AtticToTime 
            ' Version 17 inserts a curtain block at rows 12 to 15. This pushes the attic block
            ' down to rows 16 to 20 and the stop-fan combo to row 21.
            Case 17
                dg_display.CellPresentation(7, 1) = New DataGridViewComboBoxCell

                dg_display.CellPresentation(21, 1) = New DataGridViewComboBoxCell

                dg_display.ComboCellList(7, 1) = Language("PP_Stop_Run0")
                dg_display.ComboCellList(7, 1) = Language("PP_Stop_Run1")


                For i = 0 To m_listFans.Count - 1
                    dg_display.ComboCellList(21, 1) = m_listFans(m_listFans.Keys(i))
                Next

                dg_display.SetRowAsHeader(0, 0)
                dg_display.CellFormat(1, 1) = "{0:0}" 'Sys_TempCurve.Min_Tun_Fan_On

                dg_display.CellFormat(2, 1) = "{0:0}" 'Sys_VentLevels.Tunnel_Exit_Delay

                dg_display.CellFormat(3, 1) = "{0:0.0}" 'Sys_TempCurve.Non_Brood_diff

                dg_display.SetRowAsHeader(4, 0)
                dg_display.CellFormat(5, 1) = "{0:0}" 'Sys_StirFan.DelayTime 
                dg_display.CellFormat(6, 1) = "{0:0}" 'Sys_StirFan.Duration
                dg_display.CellFormat(8, 1) = "{0:0}" 'Sys_StirFan.Output 
                dg_display.SetRowAsHeader(9, 0)
                dg_display.CellFormat(10, 1) = "{0:0.0}" 'Sys_RadiantHeaters.High_Rad_Diff 
                dg_display.CellFormat(11, 1) = "{0:0}" 'Sys_RadiantHeaters.Ignition_Rad_Time 
                dg_display.SetRowAsHeader(12, 0)
                ' The curtain rows show whole numbers, matching the CByte and CShort reads in
                ' UpdateStruct.
                dg_display.CellFormat(13, 1) = "{0:0}" 'm_structCurtain.MinPosition 
                dg_display.CellFormat(14, 1) = "{0:0}" 'm_structCurtain.StepsDelay 
                dg_display.CellFormat(15, 1) = "{0:0}" 'm_structCurtain.StepSizePercent  
                dg_display.SetRowAsHeader(16, 0)
                dg_display.CellFormat(17, 1) = "{0:0.0}" 'Sys_VentAndCurtainLevels.AtticMinTemp 
                dg_display.CellFormat(18, 1) = "{0:0.0}" 'Sys_VentAndCurtainLevels.AtticMaxTemp 
                dg_display.CellFormat(19, 1) = "{0:00:00}" 'Sys_VentAndCurtainLevels.AtticFromTime 
                dg_display.CellFormat(20, 1) = "{0:00:00}" 'Sys_VentAndCurtainLevels.AtticToTime


            ' Versions 18 to 23 add a temperature-choice combo at row 22, the 23rd row. Row 6 gets
            ' no format in this branch.
            Case 18 To 23
                dg_display.CellPresentation(7, 1) = New DataGridViewComboBoxCell

                dg_display.CellPresentation(21, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(22, 1) = New DataGridViewComboBoxCell

                ' Same order as in the other branches, so the index still equals StopContFlag.
                dg_display.ComboCellList(7, 1) = Language("PP_Stop_Run0")
                dg_display.ComboCellList(7, 1) = Language("PP_Stop_Run1")


                dg_display.SetRowAsHeader(0, 0)
                dg_display.CellFormat(1, 1) = "{0:0}" 'Sys_TempCurve.Min_Tun_Fan_On

                dg_display.CellFormat(2, 1) = "{0:0}" 'Sys_VentLevels.Tunnel_Exit_Delay

                dg_display.CellFormat(3, 1) = "{0:0.0}" 'Sys_TempCurve.Non_Brood_diff

                dg_display.SetRowAsHeader(4, 0)
                dg_display.CellFormat(5, 1) = "{0:0}" 'Sys_StirFan.DelayTime 
                dg_display.CellFormat(8, 1) = "{0:0}" 'Sys_StirFan.Output 
                dg_display.SetRowAsHeader(9, 0)
                dg_display.CellFormat(10, 1) = "{0:0.0}" 'Sys_RadiantHeaters.High_Rad_Diff 
                dg_display.CellFormat(11, 1) = "{0:0}" 'Sys_RadiantHeaters.Ignition_Rad_Time 
                dg_display.SetRowAsHeader(12, 0)
                dg_display.CellFormat(13, 1) = "{0:0}" 'm_structCurtain.MinPosition 
                dg_display.CellFormat(14, 1) = "{0:0}" 'm_structCurtain.StepsDelay 
                dg_display.CellFormat(15, 1) = "{0:0}" 'm_structCurtain.StepSizePercent  
                dg_display.SetRowAsHeader(16, 0)
                dg_display.CellFormat(17, 1) = "{0:0.0}" 'Sys_VentAndCurtainLevels.AtticMinTemp 
                dg_display.CellFormat(18, 1) = "{0:0.0}" 'Sys_VentAndCurtainLevels.AtticMaxTemp 
                dg_display.CellFormat(19, 1) = "{0:00:00}" 'Sys_VentAndCurtainLevels.AtticFromTime 
                dg_display.CellFormat(20, 1) = "{0:00:00}" 'Sys_VentAndCurtainLevels.AtticToTime

                ' The stop-fan and temperature-choice combos are filled after the formats. As
                ' above, list order sets the index that UpdateStruct maps back.
                For i = 0 To m_listFans.Count - 1
                    dg_display.ComboCellList(21, 1) = m_listFans(m_listFans.Keys(i))
                Next

                ' Two items, avg then attic, so the selected index is stored unchanged as
                ' TempChoice.
                For i = 0 To m_strListTempChoice.Count - 1 ' 23
                    dg_display.ComboCellList(22, 1) = m_strListTempChoice(i)
                Next
            ' Other versions also turn row 6 into an off/on combo. This matches Duration, which is
            ' shown as HK_FeedScaleOffOn0 or HK_FeedScaleOffOn1 and read back from dg_display in
            ' UpdateStruct.
            Case Else
                dg_display.CellPresentation(6, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(7, 1) = New DataGridViewComboBoxCell

                dg_display.CellPresentation(21, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(22, 1) = New DataGridViewComboBoxCell

                ' Off is added before On, so indices 0 and 1 equal the Duration values 0 and 1.
                dg_display.ComboCellList(6, 1) = Language("HK_FeedScaleOffOn0")
                dg_display.ComboCellList(6, 1) = Language("HK_FeedScaleOffOn1")
                dg_display.ComboCellList(7, 1) = Language("PP_Stop_Run0")
                dg_display.ComboCellList(7, 1) = Language("PP_Stop_Run1")


                dg_display.SetRowAsHeader(0, 0)
                dg_display.CellFormat(1, 1) = "{0:0}" 'Sys_TempCurve.Min_Tun_Fan_On

                dg_display.CellFormat(2, 1) = "{0:0}" 'Sys_VentLevels.Tunnel_Exit_Delay

                dg_display.CellFormat(3, 1) = "{0:0.0}" 'Sys_TempCurve.Non_Brood_diff

                dg_display.SetRowAsHeader(4, 0)
                dg_display.CellFormat(5, 1) = "{0:0}" 'Sys_StirFan.DelayTime 
                dg_display.CellFormat(6, 1) = "{0:0}" 'Sys_StirFan.Duration
                dg_display.CellFormat(8, 1) = "{0:0}" 'Sys_StirFan.Output 
                dg_display.SetRowAsHeader(9, 0)
                dg_display.CellFormat(10, 1) = "{0:0.0}" 'Sys_RadiantHeaters.High_Rad_Diff 
                dg_display.CellFormat(11, 1) = "{0:0}" 'Sys_RadiantHeaters.Ignition_Rad_Time 
                dg_display.SetRowAsHeader(12, 0)
                dg_display.CellFormat(13, 1) = "{0:0}" 'm_structCurtain.MinPosition 
                dg_display.CellFormat(14, 1) = "{0:0}" 'm_structCurtain.StepsDelay 
                dg_display.CellFormat(15, 1) = "{0:0}" 'm_structCurtain.StepSizePercent  
                dg_display.SetRowAsHeader(16, 0)
                dg_display.CellFormat(17, 1) = "{0:0.0}" 'Sys_VentAndCurtainLevels.AtticMinTemp 
                dg_display.CellFormat(18, 1) = "{0:0.0}" 'Sys_VentAndCurtainLevels.AtticMaxTemp 
                dg_display.CellFormat(19, 1) = "{0:00:00}" 'Sys_VentAndCurtainLevels.AtticFromTime 
                dg_display.CellFormat(20, 1) = "{0:00:00}" 'Sys_VentAndCurtainLevels.AtticToTime

                ' The same key-order rule applies: index 0 is the none entry, then the tunnel
                ' fans, then the exhaust fans.
                For i = 0 To m_listFans.Count - 1
                    dg_display.ComboCellList(21, 1) = m_listFans(m_listFans.Keys(i))
                Next

                For i = 0 To m_strListTempChoice.Count - 1 ' 23
                    dg_display.ComboCellList(22, 1) = m_strListTempChoice(i)
                Next
        End Select

        Return True
    End Function


    ''' <summary>
    ''' Always two columns, label and value. Each row count is the highest row index the layout
    ''' writes plus one: 17+1=18 for versions 1 to 16, 21+1=22 for version 17, and 22+1=23 for
    ''' everything else. A row added to a layout must raise the count here as well.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        Select Case MyBase.MemoryVersion
            Case 1 To 16
                m_intTableTotalRows = 18
            Case 17
                m_intTableTotalRows = 22
            Case Else
                m_intTableTotalRows = 23
        End Select
    End Sub

    ''' <summary>
    ''' Writes localized labels to column 0 and the current values of the related objects to column
    ''' 1. Diffs, temperatures and times are converted to their display forms, and flags and ids are
    ''' turned into combo texts. For a MemoryVersion below 1, nothing is written and only
    ''' UpdateHelpArray runs.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If MyBase.MemoryVersion >= 1 Then 'P71

            ' Rows 0 to 3 carry the same labels in every layout.
            dg_table((0), 0) = Language("Sys_Param_Temp_And_Timer_Header")
            dg_table((1), 0) = Language("Sys_TempCurve_Struct.Min_Tun_Fan_On")
            dg_table((2), 0) = Language("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
            dg_table((3), 0) = Language("Sys_TempCurve_Struct.Non_Brood_diff")

            Select Case MyBase.MemoryVersion
                Case 1 To 16
                    dg_table((0), 0) = Language("Sys_Param_Temp_And_Timer_Header")
                    dg_table((1), 0) = Language("Sys_TempCurve_Struct.Min_Tun_Fan_On")
                    dg_table((2), 0) = Language("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
                    dg_table((3), 0) = Language("Sys_TempCurve_Struct.Non_Brood_diff")
                    dg_table((4), 0) = Language("Sys_Param_Stir_Fan_Header")
                    dg_table((5), 0) = Language("Sys_StirFan_Struct.DelayTime")
                    dg_table((6), 0) = Language("Sys_StirFan_Struct.Duration")
                    dg_table((7), 0) = Language("Sys_StirFan_Struct.Output")
                    dg_table((8), 0) = Language("Sys_StirFan_Struct.StopContFlag")
                    dg_table((9), 0) = Language("Sys_Param_Radiant_Header")
                    dg_table((10), 0) = Language("Sys_RadiantHeaters_Struct.High_Rad_Diff_ForStandard")
                    dg_table((11), 0) = Language("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
                    dg_table((12), 0) = Language("Sys_Param_Attic_Header")
                    dg_table((13), 0) = Language("Sys_CurtainsSetup_Struct.AtticMinTemp_STD")
                    dg_table((14), 0) = Language("Sys_CurtainsSetup_Struct.AtticMaxTemp_STD")
                    dg_table((15), 0) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time_STD")
                    dg_table((16), 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time_STD")
                    dg_table((17), 0) = Language("Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD")

                    ' Header rows get an empty value cell, so only their label shows.
                    dg_table((0), 1) = "" ' P71
                    dg_table((1), 1) = m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On 'Sys_TempCurve.Min_Tun_Fan_On

                    dg_table((2), 1) = m_objSysVentilationLevels.TunnelExitDelay 'Sys_VentLevels.Tunnel_Exit_Delay

                    ' Diffs go out through DiffToView here and come back through DiffToTransmit in
                    ' UpdateStruct.
                    dg_table((3), 1) = DiffToView(m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff) 'Sys_TempCurve.Non_Brood_diff

                    dg_table((4), 1) = "" ' P71
                    dg_table((5), 1) = m_objSysStirFan.m_structSetStirFan.DelayTime 'Sys_StirFan.DelayTime 
                    dg_table((6), 1) = m_objSysStirFan.m_structSetStirFan.Duration 'Sys_StirFan.Duration 
                    ' The flag picks the label key: StopContFlag 0 gives PP_Stop_Run0 and 1 gives
                    ' PP_Stop_Run1, the same texts and order as the row 7 combo.
                    dg_table((7), 1) = Language("PP_Stop_Run" & m_objSysStirFan.m_structSetStirFan.StopContFlag) 'Sys_StirFan.StopContFlag 
                    dg_table((8), 1) = m_objSysStirFan.m_structSetStirFan.Output 'Sys_StirFan.Output 
                    dg_table((9), 1) = "" ' P71
                    dg_table((10), 1) = DiffToView(m_objSysRadiantHeaters.High_Rad_Diff) 'Sys_RadiantHeaters.High_Rad_Diff 
                    dg_table((11), 1) = m_objSysRadiantHeaters.Ignition_Rad_Time 'Sys_RadiantHeaters.Ignition_Rad_Time 
                    dg_table((12), 1) = ""

                    ' Both attic limits pass through TempToView with False. UpdateStruct converts
                    ' them back with TempToTransmit.
                    dg_table((13), 1) = TempToView(m_objSysVentAndCurtainLevels.AtticMinTemp, False) 'Sys_VentAndCurtainLevels.AtticMinTemp 
                    dg_table((14), 1) = TempToView(m_objSysVentAndCurtainLevels.AtticMaxTemp, False) 'Sys_VentAndCurtainLevels.AtticMaxTemp 

                    ' Times are stored as numbers, shown through FromNumToTime, and parsed back
                    ' with FromTimeToNum.
                    dg_table((15), 1) = DalnoMex.Utilities.FromNumToTime(m_objSysVentAndCurtainLevels.AtticFromTime) 'Sys_VentAndCurtainLevels.AtticFromTime 
                    dg_table((16), 1) = DalnoMex.Utilities.FromNumToTime(m_objSysVentAndCurtainLevels.AtticToTime) 'Sys_VentAndCurtainLevels.AtticToTime 
                    ' The stored AtticStopFanNew must be one of the m_listFans keys, that is, the
                    ' none id or a tunnel or exhaust fan id; otherwise the lookup raises
                    ' KeyNotFoundException.
                    dg_table(17, 1) = m_listFans(m_objSysVentAndCurtainLevels.AtticStopFanNew) 'Sys_VentAndCurtainLevels.AtticStopFan 


                ' Version 17 layout: the curtain block fills rows 12 to 15 and the attic block
                ' fills rows 16 to 21.
                Case 17

                    dg_table((0), 0) = Language("Sys_Param_Temp_And_Timer_Header")
                    dg_table((1), 0) = Language("Sys_TempCurve_Struct.Min_Tun_Fan_On")
                    dg_table((2), 0) = Language("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
                    dg_table((3), 0) = Language("Sys_TempCurve_Struct.Non_Brood_diff")
                    dg_table((4), 0) = Language("Sys_Param_Stir_Fan_Header")
                    dg_table((5), 0) = Language("Sys_StirFan_Struct.DelayTime")
                    dg_table((6), 0) = Language("Sys_StirFan_Struct.Duration")
                    dg_table((7), 0) = Language("Sys_StirFan_Struct.Output")
                    dg_table((8), 0) = Language("Sys_StirFan_Struct.StopContFlag")
                    dg_table((9), 0) = Language("Sys_Param_Radiant_Header")
                    dg_table((10), 0) = Language("Sys_RadiantHeaters_Struct.High_Rad_Diff_ForStandard")
                    dg_table((11), 0) = Language("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
                    dg_table((12), 0) = Language("Sys_Param_Curtain_Header")
                    dg_table((13), 0) = Language("m_structCurtain.MinPosition")
                    dg_table((14), 0) = Language("m_structCurtain.StepsDelay")
                    dg_table((15), 0) = Language("m_structCurtain.StepSizePercent")
                    dg_table((16), 0) = Language("Sys_Param_Attic_Header")
                    dg_table((17), 0) = Language("Sys_CurtainsSetup_Struct.AtticMinTemp_STD")
                    dg_table((18), 0) = Language("Sys_CurtainsSetup_Struct.AtticMaxTemp_STD")
                    dg_table((19), 0) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time_STD")
                    dg_table((20), 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time_STD")
                    dg_table((21), 0) = Language("Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD")

                    dg_table((0), 1) = "" ' P71
                    dg_table((1), 1) = m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On 'Sys_TempCurve.Min_Tun_Fan_On

                    dg_table((2), 1) = m_objSysVentilationLevels.TunnelExitDelay 'Sys_VentLevels.Tunnel_Exit_Delay

                    dg_table((3), 1) = DiffToView(m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff) 'Sys_TempCurve.Non_Brood_diff

                    dg_table((4), 1) = "" ' P71
                    dg_table((5), 1) = m_objSysStirFan.m_structSetStirFan.DelayTime 'Sys_StirFan.DelayTime 
                    dg_table((6), 1) = m_objSysStirFan.m_structSetStirFan.Duration 'Sys_StirFan.Duration 
                    dg_table((7), 1) = Language("PP_Stop_Run" & m_objSysStirFan.m_structSetStirFan.StopContFlag) 'Sys_StirFan.StopContFlag 
                    dg_table((8), 1) = m_objSysStirFan.m_structSetStirFan.Output 'Sys_StirFan.Output 

                    dg_table((9), 1) = "" ' P71
                    dg_table((10), 1) = DiffToView(m_objSysRadiantHeaters.High_Rad_Diff) 'Sys_RadiantHeaters.High_Rad_Diff 
                    dg_table((11), 1) = m_objSysRadiantHeaters.Ignition_Rad_Time 'Sys_RadiantHeaters.Ignition_Rad_Time 

                    dg_table((12), 1) = ""
                    ' Curtain values are written as stored, with no unit conversion.
                    dg_table((13), 1) = m_objSysSTD_Curtain.MinPosition
                    dg_table((14), 1) = m_objSysSTD_Curtain.StepsDelay
                    dg_table((15), 1) = m_objSysSTD_Curtain.StepSizePercent

                    dg_table((16), 1) = "" ' P71
                    dg_table((17), 1) = TempToView(m_objSysVentAndCurtainLevelsNew.AtticMinTemp, False) 'Sys_VentAndCurtainLevels.AtticMinTemp 
                    dg_table((18), 1) = TempToView(m_objSysVentAndCurtainLevelsNew.AtticMaxTemp, False) 'Sys_VentAndCurtainLevels.AtticMaxTemp 

                    dg_table((19), 1) = DalnoMex.Utilities.FromNumToTime(m_objSysVentAndCurtainLevelsNew.AtticFromTime) 'Sys_VentAndCurtainLevels.AtticFromTime 
                    dg_table((20), 1) = DalnoMex.Utilities.FromNumToTime(m_objSysVentAndCurtainLevelsNew.AtticToTime) 'Sys_VentAndCurtainLevels.AtticToTime 
                    ' Same key rule as for the stop fan in versions 1 to 16: an id not in
                    ' m_listFans raises KeyNotFoundException.
                    dg_table((21), 1) = m_listFans(m_objSysVentAndCurtainLevelsNew.AtticStopFanNew)
                ' Versions 18 to 23 use the version 17 layout and add the temperature choice at
                ' row 22.
                Case 18 To 23


                    dg_table((0), 0) = Language("Sys_Param_Temp_And_Timer_Header")
                    dg_table((1), 0) = Language("Sys_TempCurve_Struct.Min_Tun_Fan_On")
                    dg_table((2), 0) = Language("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
                    dg_table((3), 0) = Language("Sys_TempCurve_Struct.Non_Brood_diff")
                    dg_table((4), 0) = Language("Sys_Param_Stir_Fan_Header")
                    dg_table((5), 0) = Language("Sys_StirFan_Struct.DelayTime")
                    dg_table((6), 0) = Language("Sys_StirFan_Struct.Duration")
                    dg_table((7), 0) = Language("Sys_StirFan_Struct.Output")
                    dg_table((8), 0) = Language("Sys_StirFan_Struct.StopContFlag")
                    dg_table((9), 0) = Language("Sys_Param_Radiant_Header")
                    dg_table((10), 0) = Language("Sys_RadiantHeaters_Struct.High_Rad_Diff_ForStandard")
                    dg_table((11), 0) = Language("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
                    dg_table((12), 0) = Language("Sys_Param_Curtain_Header")
                    dg_table((13), 0) = Language("m_structCurtain.MinPosition")
                    dg_table((14), 0) = Language("m_structCurtain.StepsDelay")
                    dg_table((15), 0) = Language("m_structCurtain.StepSizePercent")
                    dg_table((16), 0) = Language("Sys_Param_Attic_Header")
                    dg_table((17), 0) = Language("Sys_CurtainsSetup_Struct.AtticMinTemp_STD")
                    dg_table((18), 0) = Language("Sys_CurtainsSetup_Struct.AtticMaxTemp_STD")
                    dg_table((19), 0) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time_STD")
                    dg_table((20), 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time_STD")
                    dg_table((21), 0) = Language("Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD")
                    dg_table((22), 0) = Language("Sys_CurtainsSetup_Struct.Temp_Choice") ' 23

                    dg_table((0), 1) = "" ' P71
                    dg_table((1), 1) = m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On 'Sys_TempCurve.Min_Tun_Fan_On

                    dg_table((2), 1) = m_objSysVentilationLevels.TunnelExitDelay 'Sys_VentLevels.Tunnel_Exit_Delay

                    dg_table((3), 1) = DiffToView(m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff) 'Sys_TempCurve.Non_Brood_diff

                    dg_table((4), 1) = "" ' P71
                    dg_table((5), 1) = m_objSysStirFan.m_structSetStirFan.DelayTime 'Sys_StirFan.DelayTime
                    dg_table((6), 1) = m_objSysStirFan.m_structSetStirFan.Duration 'Sys_StirFan.Duration 

                    dg_table((7), 1) = Language("PP_Stop_Run" & m_objSysStirFan.m_structSetStirFan.StopContFlag)
                    dg_table((8), 1) = m_objSysStirFan.m_structSetStirFan.Output 'Sys_StirFan.Output 

                    dg_table((9), 1) = "" ' P71
                    dg_table((10), 1) = DiffToView(m_objSysRadiantHeaters.High_Rad_Diff) 'Sys_RadiantHeaters.High_Rad_Diff 
                    dg_table((11), 1) = m_objSysRadiantHeaters.Ignition_Rad_Time 'Sys_RadiantHeaters.Ignition_Rad_Time 

                    dg_table((12), 1) = ""
                    dg_table((13), 1) = m_objSysSTD_Curtain.MinPosition
                    dg_table((14), 1) = m_objSysSTD_Curtain.StepsDelay
                    dg_table((15), 1) = m_objSysSTD_Curtain.StepSizePercent

                    dg_table((16), 1) = "" ' P71
                    dg_table((17), 1) = TempToView(m_objSysVentAndCurtainLevelsTableVer5.AtticMinTemp, False) 'Sys_VentAndCurtainLevels.AtticMinTemp 
                    dg_table((18), 1) = TempToView(m_objSysVentAndCurtainLevelsTableVer5.AtticMaxTemp, False) 'Sys_VentAndCurtainLevels.AtticMaxTemp 

                    dg_table((19), 1) = DalnoMex.Utilities.FromNumToTime(m_objSysVentAndCurtainLevelsTableVer5.AtticFromTime) 'Sys_VentAndCurtainLevels.AtticFromTime 
                    dg_table((20), 1) = DalnoMex.Utilities.FromNumToTime(m_objSysVentAndCurtainLevelsTableVer5.AtticToTime) 'Sys_VentAndCurtainLevels.AtticToTime 
                    dg_table((21), 1) = m_listFans(m_objSysVentAndCurtainLevelsTableVer5.AtticStopFanNew)
                    ' TempChoice indexes m_strListTempChoice directly, so it must be 0 or 1. A
                    ' value of 1 shows PP_ATTIC; anything else raises ArgumentOutOfRangeException.
                    dg_table((22), 1) = m_strListTempChoice(m_objSysVentAndCurtainLevelsTableVer5.TempChoice) ' 23

                ' Every other version with MemoryVersion of at least 1 uses the version 7 table
                ' and shows Duration as an off/on text.
                Case Else


                    dg_table((0), 0) = Language("Sys_Param_Temp_And_Timer_Header")
                    dg_table((1), 0) = Language("Sys_TempCurve_Struct.Min_Tun_Fan_On")
                    dg_table((2), 0) = Language("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
                    dg_table((3), 0) = Language("Sys_TempCurve_Struct.Non_Brood_diff")
                    dg_table((4), 0) = Language("Sys_Param_Stir_Fan_Header")
                    ' Rows 5 and 6 use different label keys in this layout.
                    dg_table((5), 0) = Language("Sys_StirFan_Struct.CycleDelayTime")
                    dg_table((6), 0) = Language("Sys_StirFan_Struct.OperateDurationCycle")
                    dg_table((7), 0) = Language("Sys_StirFan_Struct.Output")
                    dg_table((8), 0) = Language("Sys_StirFan_Struct.StopContFlag")
                    dg_table((9), 0) = Language("Sys_Param_Radiant_Header")
                    dg_table((10), 0) = Language("Sys_RadiantHeaters_Struct.High_Rad_Diff_ForStandard")
                    dg_table((11), 0) = Language("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
                    dg_table((12), 0) = Language("Sys_Param_Curtain_Header")
                    dg_table((13), 0) = Language("m_structCurtain.MinPosition")
                    dg_table((14), 0) = Language("m_structCurtain.StepsDelay")
                    dg_table((15), 0) = Language("m_structCurtain.StepSizePercent")
                    dg_table((16), 0) = Language("Sys_Param_Attic_Header")
                    dg_table((17), 0) = Language("Sys_CurtainsSetup_Struct.AtticMinTemp_STD")
                    dg_table((18), 0) = Language("Sys_CurtainsSetup_Struct.AtticMaxTemp_STD")
                    dg_table((19), 0) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time_STD")
                    dg_table((20), 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time_STD")
                    dg_table((21), 0) = Language("Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD")
                    dg_table((22), 0) = Language("Sys_CurtainsSetup_Struct.Temp_Choice") ' 23

                    dg_table((0), 1) = "" ' P71
                    dg_table((1), 1) = m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On 'Sys_TempCurve.Min_Tun_Fan_On

                    dg_table((2), 1) = m_objSysVentilationLevels.TunnelExitDelay 'Sys_VentLevels.Tunnel_Exit_Delay

                    dg_table((3), 1) = DiffToView(m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff) 'Sys_TempCurve.Non_Brood_diff

                    dg_table((4), 1) = "" ' P71
                    dg_table((5), 1) = m_objSysStirFan.m_structSetStirFan.DelayTime 'Sys_StirFan.DelayTime 
                    ' Duration is shown as text rather than a number: 0 gives HK_FeedScaleOffOn0
                    ' and 1 gives HK_FeedScaleOffOn1, matching the row 6 combo items.
                    dg_table((6), 1) = Language("HK_FeedScaleOffOn" & m_objSysStirFan.m_structSetStirFan.Duration) ' 21

                    dg_table((7), 1) = Language("PP_Stop_Run" & m_objSysStirFan.m_structSetStirFan.StopContFlag) 'Sys_StirFan.StopContFlag 
                    dg_table((8), 1) = m_objSysStirFan.m_structSetStirFan.Output 'Sys_StirFan.Output 

                    dg_table((9), 1) = "" ' P71
                    dg_table((10), 1) = DiffToView(m_objSysRadiantHeaters.High_Rad_Diff) 'Sys_RadiantHeaters.High_Rad_Diff 
                    dg_table((11), 1) = m_objSysRadiantHeaters.Ignition_Rad_Time 'Sys_RadiantHeaters.Ignition_Rad_Time 

                    dg_table((12), 1) = ""
                    dg_table((13), 1) = m_objSysSTD_Curtain.MinPosition
                    dg_table((14), 1) = m_objSysSTD_Curtain.StepsDelay
                    dg_table((15), 1) = m_objSysSTD_Curtain.StepSizePercent

                    dg_table((16), 1) = "" ' P71
                    dg_table((17), 1) = TempToView(m_objSysVentAndCurtainLevelsTableVer7.AtticMinTemp, False) 'Sys_VentAndCurtainLevels.AtticMinTemp 
                    dg_table((18), 1) = TempToView(m_objSysVentAndCurtainLevelsTableVer7.AtticMaxTemp, False) 'Sys_VentAndCurtainLevels.AtticMaxTemp 

                    dg_table((19), 1) = DalnoMex.Utilities.FromNumToTime(m_objSysVentAndCurtainLevelsTableVer7.AtticFromTime) 'Sys_VentAndCurtainLevels.AtticFromTime 
                    dg_table((20), 1) = DalnoMex.Utilities.FromNumToTime(m_objSysVentAndCurtainLevelsTableVer7.AtticToTime) 'Sys_VentAndCurtainLevels.AtticToTime 
                    dg_table((21), 1) = m_listFans(m_objSysVentAndCurtainLevelsTableVer7.AtticStopFanNew)
                    ' As in versions 18 to 23, TempChoice must be 0 or 1 to index the list.
                    dg_table((22), 1) = m_strListTempChoice(m_objSysVentAndCurtainLevelsTableVer7.TempChoice) ' 23
            End Select


        End If

        ' Runs for every MemoryVersion, including those below 1, which skip the block above.
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Copies edited grid values back into the related objects for the current version; nothing is
    ''' transmitted here. Typed cells are read from dg_table, and combo cells from dg_display, where
    ''' the value is the selected item's index. The VB conversions throw on bad input: CByte and
    ''' CShort raise OverflowException outside 0 to 255 and -32768 to 32767, and they round halves
    ''' to even, so 12.5 becomes 12 and 13.5 becomes 14.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Select Case MyBase.MemoryVersion

            Case 1 To 16
                ' Header rows 0, 4, 9 and 12 carry no value and are skipped.
                m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On = CByte(dg_table(1, 1))
                m_objSysVentilationLevels.TunnelExitDelay = CShort(dg_table(2, 1))
                m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(CSng(dg_table(3, 1)))

                m_objSysStirFan.m_structSetStirFan.DelayTime = CShort(dg_table(5, 1))
                m_objSysStirFan.m_structSetStirFan.Duration = CShort(dg_table(6, 1))
                ' Rows 7 and 8 are read from dg_display. Row 7 is the stop/run combo index, which
                ' equals the StopContFlag value.
                m_objSysStirFan.m_structSetStirFan.StopContFlag = CByte(dg_display(7, 1))
                m_objSysStirFan.m_structSetStirFan.Output = CShort(dg_display(8, 1))

                ' DiffToTransmit is the reverse of the DiffToView used for display.
                m_objSysRadiantHeaters.High_Rad_Diff = DiffToTransmit(CSng(dg_table(10, 1)))
                m_objSysRadiantHeaters.Ignition_Rad_Time = CByte(dg_table(11, 1))

                ' Attic temperatures go back through TempToTransmit, and the times through
                ' FromTimeToNum.
                m_objSysVentAndCurtainLevels.AtticMinTemp = TempToTransmit(dg_table(13, 1))
                m_objSysVentAndCurtainLevels.AtticMaxTemp = TempToTransmit(dg_table(14, 1))
                m_objSysVentAndCurtainLevels.AtticFromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(15, 1))
                m_objSysVentAndCurtainLevels.AtticToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(16, 1))
                ' The selected index is mapped back to a device id by position: index 0 gives
                ' NONE_DEVICE_ID, index 1 the first tunnel fan, and so on through the exhaust
                ' fans.
                m_objSysVentAndCurtainLevels.AtticStopFanNew = m_listFans.Keys(CInt(dg_display(17, 1)))
            ' Version 17 also reads the curtain rows and writes its attic values into the New
            ' levels object.
            Case 17
                m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On = CByte(dg_table(1, 1))
                m_objSysVentilationLevels.TunnelExitDelay = CShort(dg_table(2, 1))
                m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(CSng(dg_table(3, 1)))

                m_objSysStirFan.m_structSetStirFan.DelayTime = CShort(dg_table(5, 1))
                m_objSysStirFan.m_structSetStirFan.Duration = CShort(dg_table(6, 1))
                m_objSysStirFan.m_structSetStirFan.StopContFlag = CByte(dg_display(7, 1))
                m_objSysStirFan.m_structSetStirFan.Output = CShort(dg_display(8, 1))

                m_objSysRadiantHeaters.High_Rad_Diff = DiffToTransmit(CSng(dg_table(10, 1)))
                m_objSysRadiantHeaters.Ignition_Rad_Time = CByte(dg_table(11, 1))

                ' Curtain values are taken as entered, without unit conversion.
                m_objSysSTD_Curtain.MinPosition = CByte(dg_table(13, 1))
                m_objSysSTD_Curtain.StepsDelay = CShort(dg_table(14, 1))
                m_objSysSTD_Curtain.StepSizePercent = CByte(dg_table(15, 1))

                m_objSysVentAndCurtainLevelsNew.AtticMinTemp = TempToTransmit(dg_table(17, 1))
                m_objSysVentAndCurtainLevelsNew.AtticMaxTemp = TempToTransmit(dg_table(18, 1))
                m_objSysVentAndCurtainLevelsNew.AtticFromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(19, 1))
                m_objSysVentAndCurtainLevelsNew.AtticToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(20, 1))
                ' Row 21 holds the stop-fan index here, because the curtain block shifted the
                ' attic rows down by four.
                m_objSysVentAndCurtainLevelsNew.AtticStopFanNew = m_listFans.Keys(CInt(dg_display(21, 1)))

            ' Versions 18 to 23 follow version 17 and also read the temperature choice.
            Case 18 To 23
                m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On = CByte(dg_table(1, 1))
                m_objSysVentilationLevels.TunnelExitDelay = CShort(dg_table(2, 1))
                m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(CSng(dg_table(3, 1)))

                m_objSysStirFan.m_structSetStirFan.DelayTime = CShort(dg_table(5, 1))
                m_objSysStirFan.m_structSetStirFan.Duration = CShort(dg_table(6, 1))
                m_objSysStirFan.m_structSetStirFan.StopContFlag = CByte(dg_display(7, 1))
                m_objSysStirFan.m_structSetStirFan.Output = CShort(dg_display(8, 1))

                m_objSysRadiantHeaters.High_Rad_Diff = DiffToTransmit(CSng(dg_table(10, 1)))
                m_objSysRadiantHeaters.Ignition_Rad_Time = CByte(dg_table(11, 1))

                m_objSysSTD_Curtain.MinPosition = CByte(dg_table(13, 1))
                m_objSysSTD_Curtain.StepsDelay = CShort(dg_table(14, 1))
                m_objSysSTD_Curtain.StepSizePercent = CByte(dg_table(15, 1))

                m_objSysVentAndCurtainLevelsTableVer5.AtticMinTemp = TempToTransmit(dg_table(17, 1))
                m_objSysVentAndCurtainLevelsTableVer5.AtticMaxTemp = TempToTransmit(dg_table(18, 1))
                m_objSysVentAndCurtainLevelsTableVer5.AtticFromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(19, 1))
                m_objSysVentAndCurtainLevelsTableVer5.AtticToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(20, 1))
                ' Index-to-id mapping, as in the earlier branches.
                m_objSysVentAndCurtainLevelsTableVer5.AtticStopFanNew = m_listFans.Keys(CInt(dg_display(21, 1)))
                ' The combo index, 0 for avg or 1 for attic, is stored as TempChoice through
                ' CShort and then CByte.
                m_objSysVentAndCurtainLevelsTableVer5.TempChoice = CByte(CShort(dg_display(22, 1))) ' 23

            ' Other versions read Duration from the off/on combo index in dg_display, so it
            ' becomes 0 or 1. Output is read from dg_table.
            Case Else
                m_objSysTemperatureCurve.m_structSysTempCurve.Min_Tun_Fan_On = CByte(dg_table(1, 1))
                m_objSysVentilationLevels.TunnelExitDelay = CShort(dg_table(2, 1))
                m_objSysTemperatureCurve.m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(CSng(dg_table(3, 1)))

                m_objSysStirFan.m_structSetStirFan.DelayTime = CShort(dg_table(5, 1))
                m_objSysStirFan.m_structSetStirFan.Duration = CShort(dg_display(6, 1))
                m_objSysStirFan.m_structSetStirFan.StopContFlag = CByte(dg_display(7, 1))
                m_objSysStirFan.m_structSetStirFan.Output = CShort(dg_table(8, 1))

                m_objSysRadiantHeaters.High_Rad_Diff = DiffToTransmit(CSng(dg_table(10, 1)))
                m_objSysRadiantHeaters.Ignition_Rad_Time = CByte(dg_table(11, 1))

                m_objSysSTD_Curtain.MinPosition = CByte(dg_table(13, 1))
                m_objSysSTD_Curtain.StepsDelay = CShort(dg_table(14, 1))
                m_objSysSTD_Curtain.StepSizePercent = CByte(dg_table(15, 1))

                m_objSysVentAndCurtainLevelsTableVer7.AtticMinTemp = TempToTransmit(dg_table(17, 1))
                m_objSysVentAndCurtainLevelsTableVer7.AtticMaxTemp = TempToTransmit(dg_table(18, 1))
                m_objSysVentAndCurtainLevelsTableVer7.AtticFromTime = DalnoMex.Utilities.FromTimeToNum(dg_table(19, 1))
                m_objSysVentAndCurtainLevelsTableVer7.AtticToTime = DalnoMex.Utilities.FromTimeToNum(dg_table(20, 1))
                m_objSysVentAndCurtainLevelsTableVer7.AtticStopFanNew = m_listFans.Keys(CInt(dg_display(21, 1)))
                ' The index 0 or 1 of the temperature-choice combo becomes TempChoice, as for
                ' versions 18 to 23.
                m_objSysVentAndCurtainLevelsTableVer7.TempChoice = CByte(CShort(dg_display(22, 1))) ' 23
        End Select
    End Sub
    ''' <summary>
    ''' Checks RadiantLow, RadiantHigh and RadiantIgnition in that order and returns True at the
    ''' first group with at least one connected digital-output device. It returns False only when
    ''' none of the three groups has one.
    ''' </summary>
    Private Function CheckRadiant() As Boolean
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("RadiantLow", DalnoMex.TypeOfIO.DO_Type) = True Then
            Return True
        ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("RadiantHigh", DalnoMex.TypeOfIO.DO_Type) = True Then
            Return True
        ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("RadiantIgnition", DalnoMex.TypeOfIO.DO_Type) = True Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
