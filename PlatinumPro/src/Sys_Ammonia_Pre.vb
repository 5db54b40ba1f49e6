' Holds one ammonia pre-treatment record (a below-heat flag, a treatment mode and a fan device
' ID), moves it to and from conv_buf, and shows it as a two-row grid. InitializeTable must run
' first, because it creates the record object and fills the two parallel lists the fan combo uses:
' display texts and device IDs. On receive, CopyData turns the mode into the text shown in row 1.
' ValueValidation stores an edit to that row, and UpdateStruct maps the text back to a mode and
' picks the fan ID by the combo index.
Imports DalnoMex

Public Class Sys_Ammonia_Pre
    Inherits ConnectDeviceToDeviceTableBaseClass

    Private m_structAmmonia As Ammonia_PreTreatment
    Private FanId As DeviceID
    Private m_strComboList As New List(Of String)
    Private m_intComboList As New List(Of Integer)
    Private m_strSelectedDevice As String

    Public Sub New()
        ' The memory-version constructor chains here through Me.New, so both constructors set
        ' table command ID 149.
        m_intTableCommandID = 149
    End Sub

    ''' <summary>The Platinum controller class (CyroTix) names the memory version on creation.</summary>
    Public Sub New(ByVal MemoryVersion As Integer)
        Me.New()
        ' CShort throws OverflowException for versions outside the Int16 range.
        m_intMemoryVersion = CShort(MemoryVersion)
    End Sub

    ''' <summary>
    ''' This is a class, not a structure, so m_structAmmonia stays Nothing until InitializeTable
    ''' creates it. The property accessors and CopyData throw before then.
    ''' </summary>
    Private Class Ammonia_PreTreatment
        ' 1 Bytes
        Public Treatment_Below As Byte
        Public Ammonia_Treatment As Byte
        Public Fan As Integer
    End Class


    Property Fan As Integer
        Get
            Return m_structAmmonia.Fan
        End Get
        Set(value As Integer)
            m_structAmmonia.Fan = value
        End Set
    End Property
    Public Property StrComboList As List(Of String)
        Get
            Return m_strComboList
        End Get
        Set(value As List(Of String))
            m_strComboList = value
        End Set
    End Property

    Public Property IntComboList As List(Of Integer)
        Get
            Return m_intComboList
        End Get
        Set(value As List(Of Integer))
            m_intComboList = value
        End Set
    End Property

    Public Property strSelectedDevice As String
        Get
            Return m_strSelectedDevice
        End Get
        Set(value As String)
            m_strSelectedDevice = value
        End Set
    End Property

    Public Property AmmoniaBelowheat As Byte
        Get
            Return m_structAmmonia.Treatment_Below
        End Get
        Set(value As Byte)
            m_structAmmonia.Treatment_Below = value
        End Set
    End Property

    Public Property AmmoniaTreatment As Byte
        Get
            Return m_structAmmonia.Ammonia_Treatment
        End Get
        Set(value As Byte)
            m_structAmmonia.Ammonia_Treatment = value
        End Set
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' A new record on each initialize resets all three fields to zero.
        m_structAmmonia = New Ammonia_PreTreatment

        ' Cleared first, so that initializing again does not add the entries twice.
        m_strComboList.Clear()
        m_intComboList.Clear()

        ' These two fixed entries sit at indices 0 and 1. They pair with the two NONE_DEVICE_ID
        ' entries added to m_intComboList, so choosing either one stores no fan.
        m_strComboList.AddRange(New String() {Language("PP_TreatmentBy0"), Language("PP_Level")})
        ' Each fan group adds one text per device, made of the group display name plus the number,
        ' for the alarm, cycle and output-feedback card kinds.
        m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.TypeAlarm_Format, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.TypeAlarm_Format) + x.ToString())
        m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.TypeCycle, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.TypeCycle) + x.ToString())
        m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("ExhaustFan", CARD_KIND.TypeOutputFeedback, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("ExhaustFan", CARD_KIND.TypeOutputFeedback) + x.ToString())

        m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.TypeAlarm_Format, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.TypeAlarm_Format) + x.ToString())
        m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.TypeCycle, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.TypeCycle) + x.ToString())
        m_strComboList.AddRange(From x In m_objDevicesGroupsManager.GroupDevicesNumbers("TunnelFan", CARD_KIND.TypeOutputFeedback, True) Select m_objDevicesGroupsManager.GroupNameForDisplay("TunnelFan", CARD_KIND.TypeOutputFeedback) + x.ToString())


        ' UpdateStruct reads this list at the same index as the chosen combo text, so entry n here
        ' is the ID for text n in m_strComboList.
        m_intComboList.AddRange(New Integer() {m_objDevicesGroupsManager.NONE_DEVICE_ID, m_objDevicesGroupsManager.NONE_DEVICE_ID})
        m_intComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.type_DigitalInput, True))
        m_intComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.type_DigitalInput, True))

        ' The size is taken after the record exists, since the field is Nothing until this method
        ' creates it.
        m_intTotalTableDataSize = Utilities.sizeof(m_structAmmonia)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        CopyDataVer(data_direction)

    End Sub
    Public Sub CopyDataVer(ByVal data_direction As DataDirection)
        ' Fields are converted in this order starting from index 1, which fixes their layout in
        ' conv_buf; reordering these calls moves the fields in the buffer.
        Dim i As Integer = 1

        Utilities.ElementConverterA(conv_buf, m_structAmmonia.Treatment_Below, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structAmmonia.Ammonia_Treatment, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structAmmonia.Fan, data_direction, i)

        ' FanId is loaded in both directions but is only read on receive, to name the fan.
        FanId.DeviceID = m_structAmmonia.Fan
        If data_direction = DataDirection.Rx_Data Then
            ' Treatment 0 shows the "PP_TreatmentBy0" text and 1 the "PP_Level" entry; any other
            ' value shows the fan's group name and number.
            Select Case m_structAmmonia.Ammonia_Treatment
                Case 0
                    m_strSelectedDevice = Language("PP_TreatmentBy" & m_structAmmonia.Ammonia_Treatment)
                Case 1
                    m_strSelectedDevice = Language("PP_Level")
                Case Else
                    ' DeviceNumber is shown plus one, so device number 0 shows as 1.
                    m_strSelectedDevice = m_objDevicesGroupsManager.GroupNameForDisplay(FanId.DeviceID) + (FanId.DeviceNumber + 1).ToString
            End Select
        End If
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        MyBase.PrepareGridForDisplay(dg_display)
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' Column 0 holds the labels and is read-only.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        ' Row 0's combo lists Yes_No0 at index 0 and Yes_No1 at index 1, matching the key suffix
        ' built from the stored flag byte.
        dg_display.ComboCellList(0, 1) = Language("PP_Yes_No0")
        dg_display.ComboCellList(0, 1) = Language("PP_Yes_No1")
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        ' The fan combo takes m_strComboList in order, so its item index matches the index into
        ' m_intComboList.
        For i1 As Int16 = 0 To m_strComboList.Count - 1
            dg_display.ComboCellList(1, 1) = m_strComboList(i1)
        Next i1


        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' The grid has two rows (below-heat flag and treatment source) and two columns (label and
        ' value).
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("Sys_AmmoniaLevel_Struct.AmmoniaTreatmentBelowHeat")
        dg_table(1, 0) = Language("Sys_Ammonia_Treatment")
        ' The key is built from the stored byte, so Treatment_Below 1 reads "PP_Yes_No1".
        dg_table(0, 1) = Language("PP_Yes_No" & m_structAmmonia.Treatment_Below)
        ' Row 1 shows the text last set by CopyData on receive or by ValueValidation on edit.
        dg_table(1, 1) = m_strSelectedDevice

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_structAmmonia.Treatment_Below = CByte(dg_display.Item(0, 1))
        ' The mode comes from the text recorded by ValueValidation, compared in the current
        ' language. The two fixed entries give modes 0 and 1; text containing the exhaust-fan
        ' label gives 2 and the tunnel-fan label gives 3. Any other text leaves the mode
        ' unchanged.
        Select Case m_strSelectedDevice
            Case Language("PP_TreatmentBy0")
                m_structAmmonia.Ammonia_Treatment = 0
            Case Language("PP_Level")
                m_structAmmonia.Ammonia_Treatment = 1
            Case Else
                If InStr(m_strSelectedDevice, Language("Relay_layout_ExhFan")) <> 0 Then
                    m_structAmmonia.Ammonia_Treatment = 2
                ElseIf InStr(m_strSelectedDevice, Language("Relay_layout_TunnelFan")) <> 0 Then
                    m_structAmmonia.Ammonia_Treatment = 3
                End If
        End Select

        ' The combo index selects the fan ID, so index 0 or 1 stores NONE_DEVICE_ID.
        m_structAmmonia.Fan = m_intComboList(dg_display.Item(1, 1))


    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_value = 0
        Dim max_value = 0
        Dim value = dg_table(row_num, col_num)
        ' Only row 1 is handled: its text is kept for UpdateStruct with no range check, and row 0
        ' edits pass through unchanged.
        Select Case row_num
            Case 1
                m_strSelectedDevice = value
        End Select


    End Sub


End Class
