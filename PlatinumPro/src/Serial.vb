' Manages a controller's communication settings table. The table holds a baud-rate code and an
' identity from serial_com and, for some memory-version and controller-type combinations, four
' channels that each pick a light dimmer. InitializeTable builds the dimmer name dictionary and
' the pool of unassigned dimmers. SetRowsAndColsNum and PrepareGridForDisplay shape a 2-row or
' 7-row grid, and ConvertDataFromStructureToDataTable fills it from serial_com and the
' LightDimmerComm channel list. ValueValidation keeps that list and the pool consistent as the
' user edits, rebuilding combo boxes on the stored grid, and TransmitData hands the list to
' LightDimmerComm for sending.
Imports DalnoMex
Imports System.Windows.Forms.DataGridView

Public Class Serial
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds the raw baud-rate code and identity. CopyData moves them to and from conv_buf, and
    ''' ConvertDataFromStructureToDataTable displays them.
    ''' </summary>
    Private serial_com As Serial_Struct

    ''' <summary>
    ''' Taken from the related objects in InitializeTable. ConvertDataFromStructureToDataTable reads
    ''' the channel list from it, so the 7-row layout needs it to be set.
    ''' </summary>
    Private m_objLightDimmerComm As LightDimmerComm
    ''' <summary>
    ''' Maps each dimmer device ID to its display name, plus NONE_DEVICE_ID to "NONE".
    ''' ValueValidation reverse-looks-up IDs by name, so the names must stay unique.
    ''' </summary>
    Public m_strListLightDimmer As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Dimmer device ID for each of channels 0 to 3, or NONE_DEVICE_ID. It is filled from
    ''' LightDimmerComm and changed by ValueValidation.
    ''' </summary>
    Private m_listIntLightDimmerID As New List(Of Integer)

    ''' <summary>
    ''' Dimmer IDs offered in the combo boxes. It starts with the dimmers not connected as devices.
    ''' IDs leave it when a channel takes them and return when a channel releases them, being
    ''' appended at the end.
    ''' </summary>
    Private m_intAvalableLightDimmers As New List(Of Integer)


    Public Sub New()
        ' Command ID 23 and the table name identify this table to the base class. Column headers
        ' are hidden because the grid supplies its own header row.
        m_intTableCommandID = 23
        _ShowColumnsHeader = False

        m_strTableName = "TableName_Communication"

    End Sub
    Public ReadOnly Property ID As Integer
        Get
            ' Gives the raw identity value stored in serial_com.
            Return serial_com.Identity
        End Get
    End Property

    Public ReadOnly Property Baudrate As Integer
        Get
            ' Gives the stored code, not a rate in bits per second.
            ' ConvertDataFromStructureToDataTable turns the code into a rate.
            Return serial_com.Baud_Rate
        End Get
    End Property

    ''' <summary>
    ''' Must run once per instance: Dictionary.Add throws if the NONE entry or a dimmer ID is
    ''' already present, and the available list is never cleared.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        Dim LightDimmerID As DeviceID

        ' The base call must come first, because the Select below reads m_intMemoryVersion and
        ' PlatinumType and iterates _RelatedObjects.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        Select Case Me.m_intMemoryVersion

            ' Versions 1 to 7 have no dimmer channels, so no lists are built.
            Case 1 To 7

                Exit Sub
            ' For 8 to 15, both branches below do the same work, so every controller type gets the
            ' dimmer lists, including types whose grid is later shown read-only.
            Case 8 To 15

                Select Case PlatinumType

                    Case ControllerType.HCS_II_Lighting, _
                         ControllerType.HCS_PCS_Lighting_v2_SimplePid, _
                         ControllerType.HCS_PCS_Lighting_v4, _
                         ControllerType.HCS_PCS_Lighting_v4_5, _
                         ControllerType.Greenhouse_PCS_Lighting, _
                         ControllerType.Greenhouse_PCS_Lighting_v1_1, _
                         ControllerType.Manure_Lighting_v3, _
                         ControllerType.Manure_Lighting_Beta_v3

                        If m_intMemoryVersion >= 8 AndAlso m_intMemoryVersion <= 16 Then

                            ' Picks the related object whose runtime type name is LightDimmerComm.
                            ' If none is present, the field stays Nothing and TransmitData skips
                            ' sending dimmers.
                            For k As Integer = 0 To _RelatedObjects.Count - 1

                                Dim ObjectName As String = _RelatedObjects(k).GetType.Name
                                If ObjectName = "LightDimmerComm" Then

                                    m_objLightDimmerComm = _RelatedObjects(k)

                                End If

                            Next
                            ' "NONE" is added first, under NONE_DEVICE_ID, so ValueValidation can
                            ' map the literal "NONE" back to that ID.
                            m_strListLightDimmer.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID, "NONE")
                            m_listIntLightDimmerID.Clear()
                            ' One dictionary entry is made per possible dimmer. For example, with
                            ' 4 possible dimmers, DeviceNumber runs 0 to 3 and the names run
                            ' "<group name> 1" to "<group name> 4".
                            Dim LightDimmersNum As Integer = m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Output)
                            For j As Integer = 1 To LightDimmersNum


                                LightDimmerID.GroupID = m_objDevicesGroupsManager.GetGroupID("LightDimmer", TypeOfIO.Output)
                                LightDimmerID.DeviceNumber = j - 1
                                LightDimmerID.IOType = DeviceIOType.Output
                                ' Dimmers already connected as devices are named but left out of
                                ' the selectable pool.
                                If m_objDevicesGroupsManager.IsDeviceConnected(LightDimmerID.DeviceID) = False Then
                                    m_intAvalableLightDimmers.Add(LightDimmerID.DeviceID)
                                End If
                                m_strListLightDimmer.Add(LightDimmerID.DeviceID, m_objDevicesGroupsManager.GroupNameForDisplay("LightDimmer", TypeOfIO.Output) & " " & j)
                            Next
                            Exit Sub

                        End If

                    Case Else
                        For k As Integer = 0 To _RelatedObjects.Count - 1

                            Dim ObjectName As String = _RelatedObjects(k).GetType.Name
                            If ObjectName = "LightDimmerComm" Then

                                m_objLightDimmerComm = _RelatedObjects(k)

                            End If

                        Next
                        m_strListLightDimmer.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID, "NONE")
                        m_listIntLightDimmerID.Clear()
                        Dim LightDimmersNum As Integer = m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Output)
                        For j As Integer = 1 To LightDimmersNum


                            LightDimmerID.GroupID = m_objDevicesGroupsManager.GetGroupID("LightDimmer", TypeOfIO.Output)
                            LightDimmerID.DeviceNumber = j - 1
                            LightDimmerID.IOType = DeviceIOType.Output
                            If m_objDevicesGroupsManager.IsDeviceConnected(LightDimmerID.DeviceID) = False Then
                                m_intAvalableLightDimmers.Add(LightDimmerID.DeviceID)
                            End If
                            m_strListLightDimmer.Add(LightDimmerID.DeviceID, m_objDevicesGroupsManager.GroupNameForDisplay("LightDimmer", TypeOfIO.Output) & " " & j)
                        Next
                        Exit Sub

                End Select
            ' Covers versions from 16 up, and also 0 or below. The listed lighting controllers get
            ' no dimmer lists here, while every other type does.
            Case Else
                Select Case PlatinumType

                    Case ControllerType.Hatching_Lighting, _
                       ControllerType.HCS_II_Lighting, _
                       ControllerType.HCS_PCS_Lighting_v2, _
                       ControllerType.HCS_PCS_Lighting_v2_SimplePid, _
                       ControllerType.HCS_PCS_Lighting_v4, _
                       ControllerType.HCS_PCS_Lighting_v4_5, _
                       ControllerType.Greenhouse_PCS_Lighting, _
                       ControllerType.Greenhouse_PCS_Lighting_v1_1, _
                       ControllerType.Manure_Lighting_v3, _
                       ControllerType.Manure_Lighting_Beta_v3
                        Exit Sub
                    Case Else
                        For k As Integer = 0 To _RelatedObjects.Count - 1

                            Dim ObjectName As String = _RelatedObjects(k).GetType.Name
                            If ObjectName = "LightDimmerComm" Then

                                m_objLightDimmerComm = _RelatedObjects(k)

                            End If

                        Next
                        m_strListLightDimmer.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID, "NONE")
                        m_listIntLightDimmerID.Clear()
                        Dim LightDimmersNum As Integer = m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Output)
                        For j As Integer = 1 To LightDimmersNum


                            LightDimmerID.GroupID = m_objDevicesGroupsManager.GetGroupID("LightDimmer", TypeOfIO.Output)
                            LightDimmerID.DeviceNumber = j - 1
                            LightDimmerID.IOType = DeviceIOType.Output
                            If m_objDevicesGroupsManager.IsDeviceConnected(LightDimmerID.DeviceID) = False Then
                                m_intAvalableLightDimmers.Add(LightDimmerID.DeviceID)
                            End If
                            m_strListLightDimmer.Add(LightDimmerID.DeviceID, m_objDevicesGroupsManager.GroupNameForDisplay("LightDimmer", TypeOfIO.Output) & " " & j)
                        Next

                End Select

        End Select

    End Sub
    ''' <summary>
    ''' Both fields are converted in this fixed order, starting from position 1 of conv_buf. The
    ''' direction argument decides whether the controller buffer or serial_com is the source.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim tmp_data As Integer = 1
        Utilities.ElementConverterA(conv_buf, serial_com.Baud_Rate, data_direction, tmp_data)
        Utilities.ElementConverterA(conv_buf, serial_com.Identity, data_direction, tmp_data)
    End Sub
    ''' <summary>
    ''' Only the dimmer channel assignment is sent here. The current list is pushed into
    ''' LightDimmerComm, serialized, and transmitted, and a failed transmit returns False.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte,
                                             ByVal offset As UShort) As Boolean

        If m_objLightDimmerComm IsNot Nothing Then
            m_objLightDimmerComm.LightDimmers = m_listIntLightDimmerID
            m_objLightDimmerComm.CopyData(DataDirection.WriteToControllerBuffer)

            If m_objLightDimmerComm.TransmitData(Primery, offset) = False Then Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Stored by PrepareGridForDisplay so ValueValidation can rebuild the combo cells later.
    ''' ValueValidation therefore depends on PrepareGridForDisplay having run.
    ''' </summary>
    Dim m_dgDisplay As datagridDisplay

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        m_dgDisplay = dg_display

        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter

        ' Rows 0 and 1 hold the baud rate and identity, which are shown but never edited here.
        dg_display.TheDataGrid.Rows(0).ReadOnly = True
        dg_display.TheDataGrid.Rows(1).ReadOnly = True

        ' The branches must match SetRowsAndColsNum. Editable combo rows are set up only where
        ' that method produces 7 rows.
        Select Case Me.m_intMemoryVersion

            Case 1 To 7
                dg_display.TheDataGrid.ReadOnly = True
            Case 8 To 15
                Select Case PlatinumType
                    Case ControllerType.Hatching_Lighting,
                         ControllerType.HCS_PCS_Lighting_v2
                        dg_display.TheDataGrid.ReadOnly = True
                    Case Else

                        ' The 7-row layout: column 1 gets a title, row 2 becomes a header, and
                        ' rows 3 to 6 become combo boxes for channels 0 to 3.
                        dg_display.ColumnSpecialPresentation(1, m_objDevicesGroupsManager.GroupNameForDisplay("LightDimmer", TypeOfIO.Output) & " 1") = Column_Special_Presentation.Title
                        dg_display.TheDataGrid.Rows(2).ReadOnly = True
                        dg_display.SetRowAsHeader(2, 0)

                        For i As Byte = 0 To 3

                            ' Each channel row's list starts with "NONE", followed by every dimmer
                            ' still in the available pool.
                            dg_display.CellPresentation(i + 3, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
                            dg_display.ComboCellList(i + 3, 1) = m_strListLightDimmer(m_objDevicesGroupsManager.NONE_DEVICE_ID)

                            For k As Byte = 1 To m_intAvalableLightDimmers.Count

                                dg_display.ComboCellList(i + 3, 1) = m_strListLightDimmer(m_intAvalableLightDimmers(k - 1))

                            Next

                        Next
                End Select

            ' Same split as in SetRowsAndColsNum: the listed lighting controllers are read-only
            ' with 2 rows, and all other types get the channel combos.
            Case Else
                Select Case PlatinumType

                    Case ControllerType.Hatching_Lighting,
                        ControllerType.HCS_II_Lighting,
                        ControllerType.HCS_PCS_Lighting_v2,
                        ControllerType.HCS_PCS_Lighting_v2_SimplePid,
                        ControllerType.HCS_PCS_Lighting_v4,
                        ControllerType.HCS_PCS_Lighting_v4_5,
                        ControllerType.Greenhouse_PCS_Lighting,
                        ControllerType.Greenhouse_PCS_Lighting_v1_1,
                        ControllerType.Manure_Lighting_v3,
                        ControllerType.Manure_Lighting_Beta_v3

                        dg_display.TheDataGrid.ReadOnly = True

                    Case Else
                        dg_display.ColumnSpecialPresentation(1, m_objDevicesGroupsManager.GroupNameForDisplay("LightDimmer", TypeOfIO.Output) & " 1") = Column_Special_Presentation.Title
                        dg_display.TheDataGrid.Rows(2).ReadOnly = True
                        dg_display.SetRowAsHeader(2, 0)

                        For i As Byte = 0 To 3

                            dg_display.CellPresentation(i + 3, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
                            dg_display.ComboCellList(i + 3, 1) = m_strListLightDimmer(m_objDevicesGroupsManager.NONE_DEVICE_ID)

                            For k As Byte = 1 To m_intAvalableLightDimmers.Count

                                dg_display.ComboCellList(i + 3, 1) = m_strListLightDimmer(m_intAvalableLightDimmers(k - 1))

                            Next

                        Next
                End Select

        End Select


        Return True

    End Function
    ''' <summary>
    ''' Two columns hold a label and a value. The 2-row layout is baud rate and identity. The 7-row
    ''' layout adds a header row and four dimmer channel rows.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2


        Select Case Me.m_intMemoryVersion

            Case 1 To 7
                m_intTableTotalRows = 2

            Case 8 To 15
                Select Case PlatinumType
                    Case ControllerType.Hatching_Lighting,
                         ControllerType.HCS_PCS_Lighting_v2
                        m_intTableTotalRows = 2
                    Case Else
                        m_intTableTotalRows = 7


                End Select

            Case Else
                Select Case PlatinumType

                    Case ControllerType.Hatching_Lighting,
                            ControllerType.HCS_II_Lighting,
                        ControllerType.HCS_PCS_Lighting_v2,
                        ControllerType.HCS_PCS_Lighting_v2_SimplePid,
                        ControllerType.HCS_PCS_Lighting_v4,
                        ControllerType.HCS_PCS_Lighting_v4_5,
                        ControllerType.Greenhouse_PCS_Lighting,
                        ControllerType.Greenhouse_PCS_Lighting_v1_1,
                        ControllerType.Manure_Lighting_v3,
                        ControllerType.Manure_Lighting_Beta_v3
                        m_intTableTotalRows = 2


                    Case Else

                        m_intTableTotalRows = 7

                End Select

        End Select
    End Sub
    ''' <summary>
    ''' Requires that InitializeTable ran, so that the dictionary knows every ID in the channel
    ''' list.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Integer
        Dim baudRateValue As Integer = 1200

        dg_table(0, 0) = Language("PP_Communication0")
        dg_table(1, 0) = Language("PP_Communication1")

        ' The code is a power-of-two step above 1200. For example, a code of 0 gives 1200, 3 gives
        ' 1200 × 8 = 9600, and 4 gives 19200.
        For i = 0 To serial_com.Baud_Rate - 1
            baudRateValue *= 2
        Next
        dg_table(0, 1) = baudRateValue

        dg_table(1, 1) = serial_com.Identity

        ' Rows 2 to 6 are filled only in the same cases where SetRowsAndColsNum gives 7 rows.
        Select Case Me.m_intMemoryVersion

            Case 1 To 7

            Case 8 To 15
                Select Case PlatinumType

                    Case ControllerType.Hatching_Lighting, _
                         ControllerType.HCS_PCS_Lighting_v2

                    Case Else

                        If m_intMemoryVersion >= 8 And PlatinumType <> ControllerType.Hatching_Lighting And PlatinumType <> ControllerType.HCS_PCS_Lighting_v2 Then

                            ' The channel list comes from LightDimmerComm, so that object must be
                            ' set, and the list must have at least four entries.
                            m_listIntLightDimmerID = m_objLightDimmerComm.LightDimmers

                            dg_table(2, 0) = Language("PP_Communication2")
                            ' Rows 3 to 6 receive labels PP_Channel0 to PP_Channel3 and the
                            ' display name of each channel's dimmer, or "NONE".
                            For i = 0 To 3
                                dg_table(3 + i, 0) = Language("PP_Channel" & i.ToString)
                                dg_table(3 + i, 1) = m_strListLightDimmer(m_listIntLightDimmerID(i))
                            Next

                        End If
                End Select

            Case Else
                Select Case PlatinumType

                    Case ControllerType.Hatching_Lighting, _
                         ControllerType.HCS_II_Lighting, _
                         ControllerType.HCS_PCS_Lighting_v2, _
                         ControllerType.HCS_PCS_Lighting_v2_SimplePid, _
                         ControllerType.HCS_PCS_Lighting_v4, _
                         ControllerType.HCS_PCS_Lighting_v4_5, _
                         ControllerType.Greenhouse_PCS_Lighting, _
                         ControllerType.Greenhouse_PCS_Lighting_v1_1, _
                         ControllerType.Manure_Lighting_v3, _
                         ControllerType.Manure_Lighting_Beta_v3

                    Case Else

                        If m_intMemoryVersion >= 8 And PlatinumType <> ControllerType.Hatching_Lighting And PlatinumType <> ControllerType.HCS_PCS_Lighting_v2 Then

                            m_listIntLightDimmerID = m_objLightDimmerComm.LightDimmers

                            dg_table(2, 0) = Language("PP_Communication2")
                            For i = 0 To 3
                                dg_table(3 + i, 0) = Language("PP_Channel" & i.ToString)
                                dg_table(3 + i, 1) = m_strListLightDimmer(m_listIntLightDimmerID(i))
                            Next

                        End If
                End Select

        End Select

        ' ValueValidation reads help_array as each channel cell's previous value, so it has to
        ' match the table after it is filled.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Only rows above 2, the dimmer channels, are handled. The method swaps dimmers between a
    ''' channel and the available pool and then rebuilds all four combo lists.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim LightDimmerID As DeviceID
        If row_num > 2 Then
            Dim ParamName As String = dg_table(row_num, col_num)
            If ParamName = "NONE" Then


                ' Finds the ID behind the cell's previous name. If that ID was a real dimmer, it
                ' goes back into the pool.
                LightDimmerID.DeviceID = (From x In m_strListLightDimmer Where x.Value = help_array(row_num, col_num)).Select(Function(u) u.Key)(0)
                If LightDimmerID.DeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID AndAlso Not m_intAvalableLightDimmers.Contains(LightDimmerID.DeviceID) Then
                    m_intAvalableLightDimmers.Add(LightDimmerID.DeviceID)
                End If
                help_array(row_num, col_num) = ParamName


                ' Row 3 maps to channel 0, so row_num - 3 indexes the channel list.
                m_listIntLightDimmerID(row_num - 3) = m_objDevicesGroupsManager.NONE_DEVICE_ID

            Else


                ' Reverse lookup from the selected name to its device ID, relying on display names
                ' being unique.
                LightDimmerID.DeviceID = (From x In m_strListLightDimmer Where x.Value = ParamName).Select(Function(u) u.Key)(0)
                ' A dimmer outside the pool belongs to another channel, so the choice is accepted
                ' only if the dimmer is still available.
                If m_intAvalableLightDimmers.Contains(LightDimmerID.DeviceID) Then
                    Dim PrevDimmerID As Integer = (From x In m_strListLightDimmer Where x.Value = help_array(row_num, col_num)).Select(Function(u) u.Key)(0)
                    help_array(row_num, col_num) = ParamName

                    m_intAvalableLightDimmers.Remove(LightDimmerID.DeviceID)
                    ' The replaced dimmer returns to the pool unless it was NONE. For example,
                    ' switching channel 1 from Dimmer 2 to Dimmer 3 removes 3 from the pool and
                    ' appends 2 to it.
                    If PrevDimmerID <> m_objDevicesGroupsManager.NONE_DEVICE_ID AndAlso Not m_intAvalableLightDimmers.Contains(PrevDimmerID) Then
                        m_intAvalableLightDimmers.Add(PrevDimmerID)
                    End If
                    m_listIntLightDimmerID(row_num - 3) = LightDimmerID.DeviceID
                Else
                    ' The selection is rejected, and the cell reverts to its previous name.
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                End If

            End If

            ' Every channel row is rebuilt, because one change alters the pool shown in all four
            ' lists.
            For i As Byte = 0 To 3


                ' The old combo cell is disposed before it is replaced.
                Utilities.DisposeObject(m_dgDisplay.CellPresentation(i + 3, 1))

                m_dgDisplay.CellPresentation(i + 3, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
                m_dgDisplay.ComboCellList(i + 3, 1) = m_strListLightDimmer(m_objDevicesGroupsManager.NONE_DEVICE_ID)
                ' A row's list is "NONE", then its own current dimmer if it has one, then the
                ' pool. So the current choice stays selectable even though it is not in the pool.
                If m_listIntLightDimmerID(i) <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                    m_dgDisplay.ComboCellList(i + 3, 1) = m_strListLightDimmer(m_listIntLightDimmerID(i))
                End If

                For k As Byte = 1 To m_intAvalableLightDimmers.Count

                    m_dgDisplay.ComboCellList(i + 3, 1) = m_strListLightDimmer(m_intAvalableLightDimmers(k - 1))

                Next

            Next
        End If
    End Sub

End Class
