' Shows a controller's light settings as two grids and moves them to and from a byte buffer, with
' a record layout chosen by table version. InitializeTable must run first: it picks and sizes the
' matching structure, fixes the record size and builds the localized labels. CopyData,
' ConvertDataFromStructureToDataTable and UpdateDownGrid each make the same split on Table_Version
' (0 to 2, 3, or above) and go to a numbered variant, so only one structure is live at a time. The
' main grid holds one row per light, and the lower grid holds the general flags, which are pushed
' to the screen through m_objUpdateLowerGridMethod.
Imports System.Runtime.InteropServices
Imports System.Data
Imports System.Collections.Generic
Imports Microsoft.VisualBasic.DateAndTime
Imports DalnoMex

Public Class HK_LightBase
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Layout for table versions 0 to 2, with no LightTable byte.
    ''' </summary>
    Protected m_structHK As HK_Light_Struct
    ''' <summary>
    ''' Layout for table version 3, which adds LightTable after NaturalLight.
    ''' </summary>
    Protected m_structHKVer3 As HK_Light_StructVer3
    ''' <summary>
    ''' Layout for versions above 3, whose target and current arrays may be sized by
    ''' TOTAL_LIGHT_COMM instead of a device group.
    ''' </summary>
    Protected m_structHKVer5 As HK_Light_StructVer5

    ''' <summary>
    ''' Uppercased localized labels set in InitializeTable and read by the UpdateDownGrid variants.
    ''' </summary>
    Protected strOff As String
    Protected strOn As String
    Protected strFeed As String
    Protected strNoFeed As String
    ''' <summary>
    ''' Row labels of the main grid; their count sets how many rows the Convert methods fill.
    ''' </summary>
    Protected m_strListLightMultiLang As List(Of String)
    ''' <summary>
    ''' A single instance, reused on every read of DownGridProperties and every lower grid update.
    ''' </summary>
    Private m_objDownGridProperties As New GridProperties
    ''' <summary>
    ''' Sizes the version 5 target and current arrays when the memory version is outside 1 to 16,
    ''' and offsets their indexes in ConvertDataFromStructureToDataTable5.
    ''' </summary>
    Private TOTAL_LIGHT_COMM As Byte


    ''' <summary>
    ''' Each read refreshes the counts and data from the current lower DataTable, so callers see the
    ''' rows the last UpdateDownGrid built, always read-only and without headers or caption.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties() As GridProperties
        Get
            m_objDownGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
            m_objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
            m_objDownGridProperties.Data = m_objDtForDownGrid
            m_objDownGridProperties.IsReadOnly = True
            m_objDownGridProperties.ShowColumnsHeaders = False
            m_objDownGridProperties.ShowCaption = False
            Return m_objDownGridProperties
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTableCommandID = 130 ' a choice, as no file gives its command (README)
        ' A fresh, empty table, so the first UpdateDownGrid call gets a false flag and builds rows
        ' without pushing them to the screen.
        m_objDtForDownGrid = New DataTable

        Dim i As Short

        ' Builds only the structure that matches the table version, since CopyData and the display
        ' methods read the fields of that one alone.
        Select Case Me.Table_Version
            Case 0 To 2

                m_structHK = New HK_Light_Struct(m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.IO))
                ' Measured after the constructor has dimensioned the arrays, so the light count is
                ' part of the size that becomes m_intRecordSize.
                struct_size = Utilities.sizeof(m_structHK)
            Case 3
                m_structHKVer3 = New HK_Light_StructVer3(m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.IO))
                struct_size = Utilities.sizeof(m_structHKVer3)
            Case Else

                ' CopyData5 makes the same memory version split, so its loops stay within the
                ' arrays sized here.
                Select Case m_intMemoryVersion
                    Case 1 To 16
                        m_structHKVer5 = New HK_Light_StructVer5(m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.IO))
                    Case Else
                        m_structHKVer5 = New HK_Light_StructVer5(TOTAL_LIGHT_COMM)
                End Select
                struct_size = Utilities.sizeof(m_structHKVer5)
        End Select

        ' These two types hide the lower grid; ConvertDataFromStructureToDataTable5 checks the
        ' same pair before updating it.
        If Me.m_enumPlatinumType = ePlatinumPro_Type.Hk_HouseAir Or _
            Me.m_enumPlatinumType = ePlatinumPro_Type.TwoWire_HouseAir Then
            m_boolShowDownGrid = False
        Else
            m_boolShowDownGrid = True
        End If

        m_intRecordSize = struct_size

        strOff = Language.Item("PP_OFF").ToString.ToUpper
        strOn = Language.Item("PP_ONN").ToString.ToUpper
        strFeed = Language.Item("PP_FEED").ToString.ToUpper
        ' Joins two localized entries with a space, so the "no feed" label follows whatever the
        ' language file gives.
        strNoFeed = Language.Item("PP_Yes_No0").ToString.ToUpper & " " & Language.Item("PP_FEED").ToString.ToUpper

        ' Row labels use the same device group as SetRowsAndColsNum, "Light" up to version 3 and
        ' "LightDimmer" above. Their count drives the display loops, so both must agree. Each call
        ' builds them anew.
        m_strListLightMultiLang = New List(Of String)
        Select Case Me.Table_Version
            Case 0 To 3
                For i = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.IO)
                    Me.m_strListLightMultiLang.Add("LIGHT " & i)
                Next
            Case Else
                For i = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.IO)
                    Me.m_strListLightMultiLang.Add("LIGHT " & i)
                Next

        End Select


    End Sub

    ''' <summary>
    ''' Needs InitializeTable first, because the structure arrays only exist after its constructor
    ''' call.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)

        Select Case Me.Table_Version
            Case 0 To 2
                CopyData1(data_direction)
            Case 3
                CopyData3(data_direction)
            Case Else
                CopyData5(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' The calls run in a fixed order starting with lngSize at 1, so the order here is the field
    ''' order of the record: three flag bytes, then every relay, every target and every current.
    ''' </summary>
    Public Sub CopyData1(data_direction As DataDirection)
        Dim lngSize As Integer
        Dim i As Int32

        lngSize = 1
        Utilities.ElementConverterA(conv_buf, m_structHK.SignalLight, (data_direction), lngSize)
        Utilities.ElementConverterA(conv_buf, m_structHK.LightSpike, (data_direction), lngSize)
        Utilities.ElementConverterA(conv_buf, m_structHK.NaturalLight, (data_direction), lngSize)


        ' Arrays start at element 1; element 0, created by the constructor's ReDim, is skipped by
        ' all three loops.
        For i = (1) To (m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.IO))
            Utilities.ElementConverterA(conv_buf, m_structHK.LightRelay(i), (data_direction), lngSize)
        Next i

        For i = (1) To (m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.IO))
            Utilities.ElementConverterA(conv_buf, m_structHK.LightTarget(i), (data_direction), lngSize)
        Next i


        For i = (1) To (m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.IO))
            Utilities.ElementConverterA(conv_buf, m_structHK.LightCurrent(i), (data_direction), lngSize)
        Next i


    End Sub

    ''' <summary>
    ''' Same order as CopyData1, with LightTable read or written after NaturalLight.
    ''' </summary>
    Public Sub CopyData3(data_direction As DataDirection)
        Dim lngSize As Integer
        Dim i As Int32

        lngSize = 1
        Utilities.ElementConverterA(conv_buf, m_structHKVer3.SignalLight, (data_direction), lngSize)
        Utilities.ElementConverterA(conv_buf, m_structHKVer3.LightSpike, (data_direction), lngSize)
        Utilities.ElementConverterA(conv_buf, m_structHKVer3.NaturalLight, (data_direction), lngSize)
        ' Reached through CopyData only for version 3, where the condition holds.
        If Table_Version >= 3 Then Utilities.ElementConverterA(conv_buf, m_structHKVer3.LightTable, (data_direction), lngSize)

        For i = (1) To (m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.IO))
            Utilities.ElementConverterA(conv_buf, m_structHKVer3.LightRelay(i), (data_direction), lngSize)
        Next i

        For i = (1) To (m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.IO))
            Utilities.ElementConverterA(conv_buf, m_structHKVer3.LightTarget(i), (data_direction), lngSize)
        Next i


        For i = (1) To (m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.IO))
            Utilities.ElementConverterA(conv_buf, m_structHKVer3.LightCurrent(i), (data_direction), lngSize)
        Next i


    End Sub

    ''' <summary>
    ''' Unlike CopyData3, LightTable is always copied, and the target and current counts depend on
    ''' the memory version.
    ''' </summary>
    Public Sub CopyData5(data_direction As DataDirection)
        Dim lngSize As Integer
        Dim i As Int32

        lngSize = 1
        Utilities.ElementConverterA(conv_buf, m_structHKVer5.SignalLight, (data_direction), lngSize)
        Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightSpike, (data_direction), lngSize)
        Utilities.ElementConverterA(conv_buf, m_structHKVer5.NaturalLight, (data_direction), lngSize)
        Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightTable, (data_direction), lngSize)

        ' Relay bytes are bounded by the "Light" group while targets and currents use the dimmer
        ' count or TOTAL_LIGHT_COMM, so the counts can differ.
        For i = (1) To (m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.IO))
            Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightRelay(i), (data_direction), lngSize)
        Next i

        ' Must follow the same memory version ranges as InitializeTable so each loop matches the
        ' array length it built.
        Select Case m_intMemoryVersion
            Case 1 To 16

                For i = (1) To (m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.IO))
                    Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightTarget(i), (data_direction), lngSize)
                Next i


                For i = (1) To (m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.IO))
                    Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightCurrent(i), (data_direction), lngSize)
                Next i
            Case Else
                For i = (1) To (TOTAL_LIGHT_COMM)
                    Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightTarget(i), (data_direction), lngSize)
                Next i


                For i = (1) To (TOTAL_LIGHT_COMM)
                    Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightCurrent(i), (data_direction), lngSize)
                Next i

        End Select

    End Sub

    ''' <summary>
    ''' Column 0 carries the light label with a blank header; columns 1 to 3 are relay, target and
    ''' current, centered to match the Convert methods.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        dg_display.TheDataGrid.Columns.Item(0).HeaderText = ""
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language("PP_Relay")
        dg_display.TheDataGrid.Columns.Item(2).HeaderText = Language("HK_LightTarget")
        dg_display.TheDataGrid.Columns.Item(3).HeaderText = Language("HK_LightCurrent")

        Return True
    End Function

    ''' <summary>
    ''' Four columns: label, relay state, target and current, in the order the Convert methods write
    ''' them.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4

        Select Case Me.Table_Version
            Case 0 To 3
                m_intTableTotalRows = m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.IO)
            Case Else

                m_intTableTotalRows = m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.IO)

        End Select
    End Sub


    ''' <summary>
    ''' Same version split as CopyData, so it reads the structure that was last filled.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)


        Select Case Me.Table_Version
            Case 0 To 2
                ConvertDataFromStructureToDataTable1(dg_table)
            Case 3
                ConvertDataFromStructureToDataTable3(dg_table)
            Case Else
                ConvertDataFromStructureToDataTable5(dg_table)
        End Select


    End Sub


    ''' <summary>
    ''' Grid row i shows array element i+1, because the byte arrays are used from element 1.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTable1(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To m_strListLightMultiLang.Count - 1
            dg_table.Item(i, 0) = m_strListLightMultiLang.Item(i)
            ' A byte of 255 shows as "---". Any other relay value is appended to a language key,
            ' so 1 looks up "PP_On_Off1"; target and current bytes get a percent sign, so 40 shows
            ' as "40%".
            dg_table.Item(i, 1) = IIf(m_structHK.LightRelay(i + 1) = 255, "---", Language.Item("PP_On_Off" & m_structHK.LightRelay(i + 1)))
            dg_table.Item(i, 2) = IIf(m_structHK.LightTarget(i + 1) = 255, "---", m_structHK.LightTarget(i + 1) & "%")
            dg_table.Item(i, 3) = IIf(m_structHK.LightCurrent(i + 1) = 255, "---", m_structHK.LightCurrent(i + 1) & "%")
        Next i
        ' The flag is taken before the lower table is rebuilt, so it is false on the first call
        ' after InitializeTable, when the table is empty, and true after that.
        UpdateDownGrid((m_objDtForDownGrid.Rows.Count > 0))

    End Sub

    ''' <summary>
    ''' Same mapping as version 1, read from the version 3 structure.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTable3(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To m_strListLightMultiLang.Count - 1
            dg_table.Item(i, 0) = m_strListLightMultiLang.Item(i)
            dg_table.Item(i, 1) = IIf(m_structHKVer3.LightRelay(i + 1) = 255, "---", Language.Item("PP_On_Off" & m_structHKVer3.LightRelay(i + 1)))
            dg_table.Item(i, 2) = IIf(m_structHKVer3.LightTarget(i + 1) = 255, "---", m_structHKVer3.LightTarget(i + 1) & "%")
            dg_table.Item(i, 3) = IIf(m_structHKVer3.LightCurrent(i + 1) = 255, "---", m_structHKVer3.LightCurrent(i + 1) & "%")
        Next i
        UpdateDownGrid((m_objDtForDownGrid.Rows.Count > 0))

    End Sub

    ''' <summary>
    ''' Rows follow the dimmer count, while relays exist only for the first lights_total rows.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTable5(ByRef dg_table As datagridTable)
        Dim i As Integer
        Dim lights_total As Int16

        lights_total = m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.IO)

        For i = 0 To m_strListLightMultiLang.Count - 1
            dg_table.Item(i, 0) = m_strListLightMultiLang.Item(i)
            ' Rows past the last relay leave the relay column empty rather than reading past the
            ' "Light" range.
            If i >= lights_total Then
                dg_table.Item(i, 1) = ""
            Else

                dg_table.Item(i, 1) = IIf(m_structHKVer5.LightRelay(i + 1) = 255, "---", Language.Item("PP_On_Off" & m_structHKVer5.LightRelay(i + 1)))
            End If
            ' Targets and currents are read from the end of the array. With TOTAL_LIGHT_COMM at 8
            ' and 4 lights, row 0 reads element 5 and row 3 reads element 8.
            dg_table.Item(i, 2) = IIf(m_structHKVer5.LightTarget(TOTAL_LIGHT_COMM - lights_total + 1 + i) = 255, "---", m_structHKVer5.LightTarget(TOTAL_LIGHT_COMM - lights_total + 1 + i) & "%")
            dg_table.Item(i, 3) = IIf(m_structHKVer5.LightCurrent(TOTAL_LIGHT_COMM - lights_total + 1 + i) = 255, "---", m_structHKVer5.LightCurrent(TOTAL_LIGHT_COMM - lights_total + 1 + i) & "%")

        Next i
        ' Skips the lower grid for the two HouseAir types, which InitializeTable hides.
        If m_enumPlatinumType <> ePlatinumPro_Type.Hk_HouseAir And m_enumPlatinumType <> ePlatinumPro_Type.TwoWire_HouseAir Then
            UpdateDownGrid((m_objDtForDownGrid.Rows.Count > 0))
        End If
    End Sub


    ''' <summary>
    ''' Each branch recomputes the push flag from the row count before the chosen variant resets the
    ''' table.
    ''' </summary>
    Private Sub UpdateDownGrid(Optional UpdateGrid As Boolean = True)
        Select Case Me.Table_Version
            Case 0 To 2
                UpdateDownGrid1((m_objDtForDownGrid.Rows.Count > 0))
            Case 3
                UpdateDownGrid3((m_objDtForDownGrid.Rows.Count > 0))
            Case Else

                UpdateDownGrid5((m_objDtForDownGrid.Rows.Count > 0))

        End Select

    End Sub

    ''' <summary>
    ''' Rebuilds the lower table from scratch with two unnamed columns: label and state.
    ''' </summary>
    Private Sub UpdateDownGrid1(Optional UpdateGrid As Boolean = True)
        Dim r As DataRow
        ' Reset removes the columns as well as the rows, which is why both are added again below.
        m_objDtForDownGrid.Reset()
        m_objDownGridProperties.GridCellsDefinition = New List(Of GridCellDefinition)
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Columns.Add()

        For i As Short = 0 To 2
            r = m_objDtForDownGrid.NewRow
            m_objDtForDownGrid.Rows.Add(r)
        Next
        If Table_Version >= 3 Then
            r = m_objDtForDownGrid.NewRow
            m_objDtForDownGrid.Rows.Add(r)

        End If
        ' Any nonzero flag byte shows as on, and zero as off.
        m_objDtForDownGrid.Rows(0)(0) = Language.Item("HK_LightSignal")
        m_objDtForDownGrid.Rows(0)(1) = IIf(m_structHK.SignalLight <> 0, strOn, strOff)
        m_objDtForDownGrid.Rows(1)(0) = Language.Item("HK_LightSpike")
        m_objDtForDownGrid.Rows(1)(1) = IIf(m_structHK.LightSpike <> 0, strOn, strOff)
        m_objDtForDownGrid.Rows(2)(0) = Language.Item("HK_LightNatural")
        m_objDtForDownGrid.Rows(2)(1) = IIf(m_structHK.NaturalLight <> 0, strOn, strOff)

        ' Errors while handing the grid to the screen callback are written to the log file and not
        ' raised, so conversion still completes.
        Try
            m_objDownGridProperties.ShowColumnsHeaders = False
            m_objDownGridProperties.Data = m_objDtForDownGrid
            ' Only pushes when the caller's flag is true; otherwise the data is left for
            ' DownGridProperties to return.
            If UpdateGrid Then m_objUpdateLowerGridMethod.Invoke(m_objDownGridProperties)

        Catch ex As Exception
            Utilities.WriteErrorToFile("System Parameters - Water And Feed", "UpdateDownGrid", m_intControllerID, 0, ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Same as UpdateDownGrid1, plus a fourth row for LightTable.
    ''' </summary>
    Private Sub UpdateDownGrid3(Optional UpdateGrid As Boolean = True)
        Dim r As DataRow
        m_objDtForDownGrid.Reset()
        m_objDownGridProperties.GridCellsDefinition = New List(Of GridCellDefinition)
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Columns.Add()

        For i As Short = 0 To 2
            r = m_objDtForDownGrid.NewRow
            m_objDtForDownGrid.Rows.Add(r)
        Next
        If Table_Version >= 3 Then
            r = m_objDtForDownGrid.NewRow
            m_objDtForDownGrid.Rows.Add(r)

        End If
        m_objDtForDownGrid.Rows(0)(0) = Language.Item("HK_LightSignal")
        m_objDtForDownGrid.Rows(0)(1) = IIf(m_structHKVer3.SignalLight <> 0, strOn, strOff)
        m_objDtForDownGrid.Rows(1)(0) = Language.Item("HK_LightSpike")
        m_objDtForDownGrid.Rows(1)(1) = IIf(m_structHKVer3.LightSpike <> 0, strOn, strOff)
        m_objDtForDownGrid.Rows(2)(0) = Language.Item("HK_LightNatural")
        m_objDtForDownGrid.Rows(2)(1) = IIf(m_structHKVer3.NaturalLight <> 0, strOn, strOff)
        ' LightTable uses the feed labels instead of on and off: nonzero shows strFeed and zero
        ' shows strNoFeed.
        m_objDtForDownGrid.Rows(3)(0) = Language.Item("HK_LightTable")
        m_objDtForDownGrid.Rows(3)(1) = IIf(m_structHKVer3.LightTable <> 0, strFeed, strNoFeed)

        Try
            m_objDownGridProperties.ShowColumnsHeaders = False
            m_objDownGridProperties.Data = m_objDtForDownGrid
            If UpdateGrid Then m_objUpdateLowerGridMethod.Invoke(m_objDownGridProperties)

        Catch ex As Exception
            Utilities.WriteErrorToFile("System Parameters - Water And Feed", "UpdateDownGrid", m_intControllerID, 0, ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Versions above 3 always have LightTable, so the fourth row is added without a version check.
    ''' </summary>
    Private Sub UpdateDownGrid5(Optional UpdateGrid As Boolean = True)
        Dim r As DataRow
        m_objDtForDownGrid.Reset()
        m_objDownGridProperties.GridCellsDefinition = New List(Of GridCellDefinition)
        m_objDtForDownGrid.Columns.Add()
        m_objDtForDownGrid.Columns.Add()

        For i As Short = 0 To 2
            r = m_objDtForDownGrid.NewRow
            m_objDtForDownGrid.Rows.Add(r)
        Next

        r = m_objDtForDownGrid.NewRow
        m_objDtForDownGrid.Rows.Add(r)


        m_objDtForDownGrid.Rows(0)(0) = Language.Item("HK_LightSignal")
        m_objDtForDownGrid.Rows(0)(1) = IIf(m_structHKVer5.SignalLight <> 0, strOn, strOff)
        m_objDtForDownGrid.Rows(1)(0) = Language.Item("HK_LightSpike")
        m_objDtForDownGrid.Rows(1)(1) = IIf(m_structHKVer5.LightSpike <> 0, strOn, strOff)
        m_objDtForDownGrid.Rows(2)(0) = Language.Item("HK_LightNatural")
        m_objDtForDownGrid.Rows(2)(1) = IIf(m_structHKVer5.NaturalLight <> 0, strOn, strOff)
        m_objDtForDownGrid.Rows(3)(0) = Language.Item("HK_LightTable")
        m_objDtForDownGrid.Rows(3)(1) = IIf(m_structHKVer5.LightTable <> 0, strFeed, strNoFeed)
        Try
            m_objDownGridProperties.ShowColumnsHeaders = False
            m_objDownGridProperties.Data = m_objDtForDownGrid
            If UpdateGrid Then m_objUpdateLowerGridMethod.Invoke(m_objDownGridProperties)

        Catch ex As Exception
            Utilities.WriteErrorToFile("System Parameters - Water And Feed", "UpdateDownGrid", m_intControllerID, 0, ex.ToString())
        End Try


    End Sub

    ''' <summary>
    ''' The arrays are not fixed in size, so the constructor must be called before the record size
    ''' is measured or any element is used.
    ''' </summary>
    Protected Structure HK_Light_Struct
        Public SignalLight As Byte
        Public LightSpike As Byte
        Public NaturalLight As Byte
        Public LightRelay() As Byte
        Public LightTarget() As Byte
        Public LightCurrent() As Byte


        ''' <summary>
        ''' ReDim with TotalLights creates TotalLights + 1 elements, 0 through TotalLights; the copy
        ''' loops start at 1.
        ''' </summary>
        Public Sub New(ByVal TotalLights As Integer)
            ReDim LightRelay(TotalLights)
            ReDim LightTarget(TotalLights)
            ReDim LightCurrent(TotalLights)
        End Sub
    End Structure
    ''' <summary>
    ''' Same fields as HK_Light_Struct, with LightTable placed after NaturalLight to match
    ''' CopyData3.
    ''' </summary>
    Protected Structure HK_Light_StructVer3
        Public SignalLight As Byte
        Public LightSpike As Byte
        Public NaturalLight As Byte
        Public LightTable As Byte
        Public LightRelay() As Byte
        Public LightTarget() As Byte
        Public LightCurrent() As Byte


        Public Sub New(ByVal TotalLights As Integer)
            ReDim LightRelay(TotalLights)
            ReDim LightTarget(TotalLights)
            ReDim LightCurrent(TotalLights)
        End Sub
    End Structure

    ''' <summary>
    ''' Same fields as version 3; the size passed in can be a device group count or
    ''' TOTAL_LIGHT_COMM, depending on the memory version.
    ''' </summary>
    Protected Structure HK_Light_StructVer5
        Public SignalLight As Byte
        Public LightSpike As Byte
        Public NaturalLight As Byte
        Public LightTable As Byte
        Public LightRelay() As Byte
        Public LightTarget() As Byte
        Public LightCurrent() As Byte


        Public Sub New(ByVal TotalLights As Integer)
            ReDim LightRelay(TotalLights)
            ReDim LightTarget(TotalLights)
            ReDim LightCurrent(TotalLights)
        End Sub
    End Structure
End Class
