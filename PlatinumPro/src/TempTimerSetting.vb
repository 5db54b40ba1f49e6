' Holds a controller's temperature-timer table: one record per connected device or setting, each
' with on and off temperatures, a mode bit field and an option index. InitializeTable works out
' how many records to expect from the program setup and the connected device groups.
' CopyDataForReceive decodes that many records from conv_buf into m_listObjTempTimer and labels
' each one by device code and memory version. SetRowsAndColsNum, PrepareGridForDisplay and
' ConvertDataFromStructureToDataTable then size, shape and fill the grid, and ValueValidation
' checks edits against help_array. UpdateStruct writes grid edits back into the list, and
' CopyDataForTransmit encodes the list in the same field order it was read in. From memory version
' 17 the layout gains a natural column and curtain rows, and Set_Temp_On, captured on receive,
' caps heat ON edits.
Imports DalnoMex
Imports DevicesGroupsManager

''' <summary>
''' List index, grid row and buffer record number are kept equal throughout, so every method
''' addresses a record by the same row number.
''' </summary>
Public Class TempTimerSetting
    Inherits cPlatinumProTable


#Region "Constructor"
    ''' <summary>
    ''' Gives the base class the command ID 247 and sets its enable_send_to and
    ''' m_boolReadTableSizeFromController flags; the record count used for parsing is still computed
    ''' in InitializeTable.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 247
        enable_send_to = True
        m_boolReadTableSizeFromController = True
    End Sub
#End Region
#Region "InitializeTable"

    ''' <summary>
    ''' Must run before CopyDataForReceive and SetRowsAndColsNum, because both depend on
    ''' m_intTotalDevicesForRead: the first reads exactly that many records and the second makes
    ''' that many grid rows.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base call comes first so that its preferences are in place before the table-specific
        ' values below are set.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)    '  set table preferences according to standard mechanizem
        '================================================================
        m_intRecordSize = 14


        ' Table specific !
        ' should be checked and changed if nesseccary according to specific controller and version specifications
        'all variable here should be wrotten as specifice sub routine that can be changed when needed
        '-----------------------------------------------------------------
        m_intTotalDevicesForRead = 1
        If m_objProgramSetup.TunnelVentilation = YES_NO.YES Then
            m_intTotalDevicesForRead += 1
        End If
        m_intTotalDevicesForRead += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("StirFan", TypeOfIO.NONE) +
        m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.NONE) +
        m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.NONE)


        m_intTotalDevicesForRead += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Heat", TypeOfIO.NONE)
        m_intTotalDevicesForRead += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("RadiantLow", TypeOfIO.NONE)
        m_intTotalDevicesForRead += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CoolPad", TypeOfIO.NONE)

        m_intTotalDevicesForRead += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Fogger", TypeOfIO.NONE)

        ' Curtain rows and the extra row for natural ventilation are counted only from memory
        ' version 17, which matches the curtain branch on receive and the seven-column layout.
        ' Continuing the example, version 17 with natural ventilation on and 2 curtain devices
        ' gives 7 + 2 + 1 = 10.
        If MemoryVersion >= 17 Then
            m_intTotalDevicesForRead += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.NONE) ' curtain first open & second open
            If m_objProgramSetup.NaturalVentilation = YES_NO.YES Then
                m_intTotalDevicesForRead += 1
            End If
        End If
    End Sub
#End Region
#Region "Structure"

    ''' <summary>
    ''' Only Device, Temp_On, Temp_Of, Mode and Ooption travel to and from conv_buf; the other
    ''' fields are set on receive to steer how the grid shows the row.
    ''' </summary>
    Private Structure TempTimerStruct
        ''' <summary>
        ''' Either a device index resolved through GroupKeyName or one of the reserved codes that
        ''' CopyDataForReceive maps to the set temperature, tunnel or natural rows.
        ''' </summary>
        Dim Device As UInt32
        Dim Temp_On As Single
        Dim Temp_Of As Single
        ''' <summary>
        ''' Bit field read and written by the grid code: &amp;H1 is the min-vent column, &amp;H2 the
        ''' natural column and &amp;H4 the tunnel column.
        ''' </summary>
        Dim Mode As Byte
        ''' <summary>
        ''' Index appended to the PP_TempTimerComboFan or PP_TempTimerComboOther language key to
        ''' show the option text.
        ''' </summary>
        Dim Ooption As Byte
        ''' <summary>
        ''' When False, ConvertDataFromStructureToDataTable blanks the mode columns for this row.
        ''' </summary>
        Dim CheckBox1 As Boolean
        Dim CheckBox2 As Boolean
        ''' <summary>
        ''' When False, the option column is shown blank and UpdateStruct stores option 0.
        ''' </summary>
        Dim ComboBox As Boolean
        ''' <summary>
        ''' Text shown in the device column, with a two-character prefix.
        ''' </summary>
        Dim DeviceName_Num As String
        ''' <summary>
        ''' Group key or setting key; every per-row Select in the grid and validation code switches
        ''' on this string.
        ''' </summary>
        Dim DeviceName As String

    End Structure


#End Region
#Region "Enum"

    'copy columns names according to the columns names in the display from help array 
    Protected Enum COULMNS_NAME As Integer
        ''' <summary>
        ''' Six-column layout used below memory version 17. ONN and OFF are 1 and 2 here and in
        ''' COULMNS_NAME_NATURAL, which lets ValueValidation use this enum for either layout.
        ''' </summary>
        DEVICE = 0
        ONN
        OFF
        MIN_VENT
        TUNNEL
        OPTIONN
    End Enum

    ''' <summary>
    ''' Seven-column layout used from memory version 17, with the natural column inserted before
    ''' tunnel.
    ''' </summary>
    Protected Enum COULMNS_NAME_NATURAL As Integer
        DEVICE = 0
        ONN
        OFF
        MIN_VENT
        NATURAL
        TUNNEL
        OPTIONN
    End Enum


#End Region
#Region "Variables"

    ''' <summary>
    ''' One entry per grid row, in buffer order. Because TempTimerStruct is a value type, Item
    ''' returns a copy, which is why UpdateStruct removes, edits and reinserts entries instead of
    ''' assigning fields in place.
    ''' </summary>
    Dim m_listObjTempTimer As New List(Of TempTimerStruct)
    ''' <summary>
    ''' Scratch record that receive, transmit and UpdateStruct each reuse for the single record they
    ''' are working on.
    ''' </summary>
    Dim m_ObjTempTimer As TempTimerStruct
    ''' <summary>
    ''' Record count computed in InitializeTable; it drives the receive loop and the grid row count.
    ''' </summary>
    Protected m_intTotalDevicesForRead As Int16

    ''' <summary>
    ''' Raw Temp_On of the SET_TEMPERATURE record, kept in controller units; ValueValidation passes
    ''' it through TempToView to cap heat ON values.
    ''' </summary>
    Protected Set_Temp_On As Single

#End Region
#Region "CopyData"

    ''' <summary>
    ''' Appends the decoded records to m_listObjTempTimer. Any exception is rethrown to the caller
    ''' unchanged.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        ' The same running offset is handed to every ElementConverterA call, starting at 1, so
        ' fields are taken in the order Device, Temp_On, Temp_Of, Mode, Ooption;
        ' CopyDataForTransmit must write them in that same order.
        Dim intBytesAddress As Integer = 1
        Dim device As UInt32

        Dim obj_set As String = ""
        Dim rec_count, i As Integer
        Try

            ' rec_count is the last index, so a total of 0 gives -1 and the loop does not run.
            rec_count = m_intTotalDevicesForRead - 1
            For i = 0 To rec_count
                ' A fresh structure each pass resets the flags to False and the names to Nothing.
                ' A record whose key matches no case below is therefore still added, with blank
                ' display settings, and rows stay aligned with buffer records.
                m_ObjTempTimer = (New TempTimerStruct())
                ' Device is read into a local first because the code is used again below for the
                ' key lookup, GroupIOType, GroupNameForDisplay and DeviceNumber.
                ElementConverterA(conv_buf, device, DataDirection.BufferToElement, intBytesAddress)
                m_ObjTempTimer.Device = device
                ElementConverterA(conv_buf, m_ObjTempTimer.Temp_On, DataDirection.BufferToElement, intBytesAddress)
                ElementConverterA(conv_buf, m_ObjTempTimer.Temp_Of, DataDirection.BufferToElement, intBytesAddress)
                ElementConverterA(conv_buf, m_ObjTempTimer.Mode, DataDirection.BufferToElement, intBytesAddress)
                ElementConverterA(conv_buf, m_ObjTempTimer.Ooption, DataDirection.BufferToElement, intBytesAddress)
                ' Which codes are reserved depends on the memory version: 46 and 48 for versions 1
                ' to 10, 100 and 102 for 11 to 15, and 100, 101 and 102 for every other version,
                ' including 16. Any other code is looked up with GroupKeyName. Example: at version
                ' 12, code 102 becomes TUNNEL_SETTING, while 101 goes to GroupKeyName.
                Select Case m_intMemoryVersion
                    Case 1 To 10
                        Select Case device
                            Case 46 'set_temperature
                                obj_set = "SET_TEMPERATURE"

                            Case 48 'tunnel
                                obj_set = "TUNNEL_SETTING"

                            Case Else
                                obj_set = m_objDevicesGroupsManager.GroupKeyName(device)

                        End Select
                    Case 11 To 15
                        Select Case device
                            Case 100 'set_temperature
                                obj_set = "SET_TEMPERATURE"

                            Case 102 'tunnel
                                obj_set = "TUNNEL_SETTING"

                            Case Else
                                obj_set = m_objDevicesGroupsManager.GroupKeyName(device)

                        End Select
                    Case Else

                        Select Case device
                            Case 100 'set_temperature
                                obj_set = "SET_TEMPERATURE"

                            Case 101 'natural
                                obj_set = "NATURAL_SETTING"

                            Case 102 'tunnel
                                obj_set = "TUNNEL_SETTING"

                            Case Else
                                obj_set = m_objDevicesGroupsManager.GroupKeyName(device)

                        End Select

                End Select
                ' These key strings must match the ones used in PrepareGridForDisplay,
                ' ConvertDataFromStructureToDataTable and ValueValidation, because each of those
                ' methods picks its behaviour by DeviceName.
                Select Case obj_set

                    Case "StirFan", "TunnelFan", "ExhaustFan", "CoolPad", "Fogger"
                        m_ObjTempTimer.CheckBox1 = True
                        m_ObjTempTimer.CheckBox2 = True
                        m_ObjTempTimer.ComboBox = True
                        ' IO-type devices get a "* " prefix and the others get two spaces so that
                        ' names line up. Example: an IO stir fan numbered 2 shows "* " + its
                        ' display name + " 2".
                        If (m_objDevicesGroupsManager.GroupIOType(device) = DeviceIOType.IO) Then
                            m_ObjTempTimer.DeviceName_Num = "* " + m_objDevicesGroupsManager.GroupNameForDisplay(device).ToString + " " + CStr(m_objDevicesGroupsManager.DeviceNumber(device))
                        Else
                            m_ObjTempTimer.DeviceName_Num = "  " + m_objDevicesGroupsManager.GroupNameForDisplay(device).ToString + " " + CStr(m_objDevicesGroupsManager.DeviceNumber(device))
                        End If

                        m_ObjTempTimer.DeviceName = obj_set

                    ' Heat rows carry no mode flags and no option, so both are shown blank.
                    Case "Heat", "RadiantLow"
                        m_ObjTempTimer.CheckBox1 = False
                        m_ObjTempTimer.CheckBox2 = False
                        m_ObjTempTimer.ComboBox = False
                        m_ObjTempTimer.DeviceName_Num = "  " + m_objDevicesGroupsManager.GroupNameForDisplay(device).ToString + " " + CStr(m_objDevicesGroupsManager.DeviceNumber(device))
                        m_ObjTempTimer.DeviceName = obj_set

                    Case "CurtainOpen"
                        ' Curtain rows are filled in only from version 17. Below it they keep the
                        ' blank defaults, although the record is still added.
                        If MemoryVersion >= 17 Then
                            m_ObjTempTimer.CheckBox1 = True
                            m_ObjTempTimer.CheckBox2 = True
                            m_ObjTempTimer.ComboBox = False
                            m_ObjTempTimer.DeviceName_Num = "  " + m_objDevicesGroupsManager.GroupNameForDisplay(device).ToString + " " + CStr(m_objDevicesGroupsManager.DeviceNumber(device))
                            m_ObjTempTimer.DeviceName = obj_set
                        End If

                    Case "SET_TEMPERATURE"
                        m_ObjTempTimer.CheckBox1 = False
                        m_ObjTempTimer.CheckBox2 = False
                        m_ObjTempTimer.ComboBox = False
                        m_ObjTempTimer.DeviceName = "SET_TEMPERATURE"
                        m_ObjTempTimer.DeviceName_Num = "  SET TEMPERATURE"
                        ' Captured here so that ValueValidation can cap heat ON values without
                        ' looking up the set-temperature row.
                        Set_Temp_On = m_ObjTempTimer.Temp_On

                    Case "TUNNEL_SETTING"
                        m_ObjTempTimer.CheckBox1 = False
                        m_ObjTempTimer.CheckBox2 = False
                        m_ObjTempTimer.ComboBox = False
                        m_ObjTempTimer.DeviceName = "TUNNEL_SETTING"
                        m_ObjTempTimer.DeviceName_Num = "  TUNNEL SETTING"

                    Case "NATURAL_SETTING"
                        m_ObjTempTimer.CheckBox1 = False
                        m_ObjTempTimer.CheckBox2 = False
                        m_ObjTempTimer.ComboBox = False
                        m_ObjTempTimer.DeviceName = "NATURAL_SETTING"
                        m_ObjTempTimer.DeviceName_Num = "  NATURAL SETTING"

                End Select

                ' Added whether or not a case matched, to keep the list index equal to the record
                ' number.
                m_listObjTempTimer.Add(m_ObjTempTimer)
            Next

        Catch ex As Exception
            ' Throw with no operand rethrows the original exception with its stack trace intact.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Writes every list entry into conv_buf from offset 1, field by field in the receive order.
    ''' The list count, not m_intTotalDevicesForRead, decides how many records are written, so the
    ''' list must hold the records filled on receive and updated by UpdateStruct.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim intBytesAddress As Integer = 1
        Dim device As Int32

        Try


            For i = 0 To m_listObjTempTimer.Count - 1
                m_ObjTempTimer = m_listObjTempTimer(i)
                ' The device code is copied into a typed local, which is the variable handed to
                ' the converter.
                device = m_ObjTempTimer.Device
                ElementConverterA(conv_buf, device, DataDirection.ElementToBuffer, intBytesAddress)
                ElementConverterA(conv_buf, m_ObjTempTimer.Temp_On, DataDirection.ElementToBuffer, intBytesAddress)
                ElementConverterA(conv_buf, m_ObjTempTimer.Temp_Of, DataDirection.ElementToBuffer, intBytesAddress)
                ElementConverterA(conv_buf, m_ObjTempTimer.Mode, DataDirection.ElementToBuffer, intBytesAddress)
                ElementConverterA(conv_buf, m_ObjTempTimer.Ooption, DataDirection.ElementToBuffer, intBytesAddress)


            Next
        Catch ex As Exception
            Throw
        End Try

    End Sub
#End Region
#Region "PrepareGridForDisplay"

    ''' <summary>
    ''' Relies on SetRowsAndColsNum having set m_intTableTotalColumns. Sets alignment, localized
    ''' headers, a one-decimal temperature format, and per-row cell types and read-only cells chosen
    ''' by DeviceName. Returns True whenever it does not throw.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean



        ' The device column holds names only and is never edited.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True


        '-----------------------------------------------------------------
        Dim ColumnsCounter As Integer
        ' The device name is aligned left; every following column, up to the last one of the
        ' current layout, is centred.
        dg_display.ColumnAlignment(COULMNS_NAME.DEVICE) = DataGridViewContentAlignment.MiddleLeft
        For ColumnsCounter = COULMNS_NAME.ONN To m_intTableTotalColumns - 1 Step 1
            dg_display.ColumnAlignment(ColumnsCounter) = DataGridViewContentAlignment.MiddleCenter
        Next


        ' Header keys are built from the column index, so column 3 reads PP_TempTimerHeaderNew3 at
        ' version 17 and above, and PP_TempTimerHeader3 below it.
        For ColumnsCounter = COULMNS_NAME.DEVICE To m_intTableTotalColumns - 1 Step 1
            If MemoryVersion >= 17 Then
                dg_display.TheDataGrid.Columns.Item(ColumnsCounter).HeaderText = Language("PP_TempTimerHeaderNew" + ColumnsCounter.ToString)
            Else
                dg_display.TheDataGrid.Columns.Item(ColumnsCounter).HeaderText = Language("PP_TempTimerHeader" + ColumnsCounter.ToString)
            End If
        Next


        ' Columns 1 and 2 are the ON and OFF temperatures; a value of 21 is shown as 21.0.
        dg_display.ColumnFormat(1) = "{0:0.0}"
        dg_display.ColumnFormat(2) = "{0:0.0}"
        Dim rowcounter As Int16
        ' In the seven-column layout, columns 3 to 5 are the min-vent, natural and tunnel
        ' checkboxes and column 6 is the option combo.
        If MemoryVersion >= 17 Then
            Try
                For rowcounter = 0 To m_listObjTempTimer.Count - 1 Step 1
                    Select Case m_listObjTempTimer.Item(rowcounter).DeviceName
                        Case "StirFan", "TunnelFan", "ExhaustFan"
                            dg_display.CellPresentation(rowcounter, 6) = New DataGridViewComboBoxCell()
                            dg_display.CellPresentation(rowcounter, 3) = New DataGridViewCheckBoxCell()
                            dg_display.CellPresentation(rowcounter, 4) = New DataGridViewCheckBoxCell()
                            dg_display.CellPresentation(rowcounter, 5) = New DataGridViewCheckBoxCell()
                            ' Option keys are given in ascending suffix order: fan rows get two
                            ' options and cool pad and fogger rows get six. These are the same
                            ' suffixes that ConvertDataFromStructureToDataTable builds from
                            ' Ooption.
                            dg_display.ComboCellList(rowcounter, 6) = Language("PP_TempTimerComboFan0")
                            dg_display.ComboCellList(rowcounter, 6) = Language("PP_TempTimerComboFan1")

                        Case "CoolPad", "Fogger"
                            dg_display.CellPresentation(rowcounter, 6) = New DataGridViewComboBoxCell()
                            dg_display.CellPresentation(rowcounter, 3) = New DataGridViewCheckBoxCell()
                            dg_display.CellPresentation(rowcounter, 4) = New DataGridViewCheckBoxCell()
                            dg_display.CellPresentation(rowcounter, 5) = New DataGridViewCheckBoxCell()
                            dg_display.ComboCellList(rowcounter, 6) = Language("PP_TempTimerComboOther0")
                            dg_display.ComboCellList(rowcounter, 6) = Language("PP_TempTimerComboOther1")
                            dg_display.ComboCellList(rowcounter, 6) = Language("PP_TempTimerComboOther2")
                            dg_display.ComboCellList(rowcounter, 6) = Language("PP_TempTimerComboOther3")
                            dg_display.ComboCellList(rowcounter, 6) = Language("PP_TempTimerComboOther4")
                            dg_display.ComboCellList(rowcounter, 6) = Language("PP_TempTimerComboOther5")

                        ' Only ON and OFF stay editable for heat rows, matching the blank mode and
                        ' option cells written on receive.
                        Case "Heat", "RadiantLow"
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(3).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(4).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(5).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(6).ReadOnly = True

                        ' Curtains have mode checkboxes but no option, matching ComboBox False on
                        ' receive.
                        Case "CurtainOpen"
                            dg_display.CellPresentation(rowcounter, 3) = New DataGridViewCheckBoxCell()
                            dg_display.CellPresentation(rowcounter, 4) = New DataGridViewCheckBoxCell()
                            dg_display.CellPresentation(rowcounter, 5) = New DataGridViewCheckBoxCell()
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(6).ReadOnly = True

                        ' Only ON is editable; OFF is written blank for this row in
                        ' ConvertDataFromStructureToDataTable.
                        Case "SET_TEMPERATURE"
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(1).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(2).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(3).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(4).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(5).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(6).ReadOnly = True
                        ' Tunnel and natural rows expose only their ON and OFF temperatures.
                        Case "TUNNEL_SETTING"
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(3).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(4).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(5).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(6).ReadOnly = True

                        Case "NATURAL_SETTING"
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(3).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(4).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(5).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(6).ReadOnly = True

                    End Select
                Next
            Catch ex As Exception
                Throw
            End Try

        Else
            ' In the six-column layout, columns 3 and 4 are the min-vent and tunnel checkboxes and
            ' column 5 is the option combo. There are no curtain or natural cases here, and rows
            ' whose DeviceName matches no case keep the default cells.
            Try
                For rowcounter = 0 To m_listObjTempTimer.Count - 1 Step 1
                    Select Case m_listObjTempTimer.Item(rowcounter).DeviceName

                        Case "StirFan", "TunnelFan", "ExhaustFan"
                            dg_display.CellPresentation(rowcounter, 5) = New DataGridViewComboBoxCell()
                            dg_display.CellPresentation(rowcounter, 3) = New DataGridViewCheckBoxCell()
                            dg_display.CellPresentation(rowcounter, 4) = New DataGridViewCheckBoxCell()
                            dg_display.ComboCellList(rowcounter, 5) = Language("PP_TempTimerComboFan0")
                            dg_display.ComboCellList(rowcounter, 5) = Language("PP_TempTimerComboFan1")

                        Case "CoolPad", "Fogger"
                            dg_display.CellPresentation(rowcounter, 5) = New DataGridViewComboBoxCell()
                            dg_display.CellPresentation(rowcounter, 3) = New DataGridViewCheckBoxCell()
                            dg_display.CellPresentation(rowcounter, 4) = New DataGridViewCheckBoxCell()
                            dg_display.ComboCellList(rowcounter, 5) = Language("PP_TempTimerComboOther0")
                            dg_display.ComboCellList(rowcounter, 5) = Language("PP_TempTimerComboOther1")
                            dg_display.ComboCellList(rowcounter, 5) = Language("PP_TempTimerComboOther2")
                            dg_display.ComboCellList(rowcounter, 5) = Language("PP_TempTimerComboOther3")
                            dg_display.ComboCellList(rowcounter, 5) = Language("PP_TempTimerComboOther4")
                            dg_display.ComboCellList(rowcounter, 5) = Language("PP_TempTimerComboOther5")

                        Case "Heat", "RadiantLow"
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(3).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(4).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(5).ReadOnly = True

                        Case "SET_TEMPERATURE"
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(1).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(2).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(3).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(4).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(5).ReadOnly = True
                        Case "TUNNEL_SETTING"
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(3).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(4).ReadOnly = True
                            dg_display.TheDataGrid.Rows(rowcounter).Cells(5).ReadOnly = True

                    End Select
                Next
            Catch ex As Exception
                Throw
            End Try

        End If
        Return True
    End Function

    ''' <summary>
    ''' Seven and six are the member counts of COULMNS_NAME_NATURAL and COULMNS_NAME, so the column
    ''' count and the enum used elsewhere agree for each version.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = m_intTotalDevicesForRead
        If MemoryVersion >= 17 Then
            m_intTableTotalColumns = 7
        Else
            m_intTableTotalColumns = 6
        End If

    End Sub
#End Region
#Region "ConvertData"

    ''' <summary>
    ''' Fills one table row per list entry, picking the column enum by memory version, then hands
    ''' the table to UpdateHelpArray.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim rowcounter As Int16
        Try
            If MemoryVersion >= 17 Then
                For rowcounter = 0 To m_listObjTempTimer.Count - 1 Step 1
                    dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.DEVICE) = m_listObjTempTimer.Item(rowcounter).DeviceName_Num
                    ' TempToView turns controller units into the view units that ValueValidation
                    ' checks and that TempToTransmit converts back in UpdateStruct.
                    dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.ONN) = TempToView(m_listObjTempTimer.Item(rowcounter).Temp_On)

                    ' The set-temperature row has no off value, so its cell is blank; UpdateStruct
                    ' turns that blank into 0.
                    If m_listObjTempTimer.Item(rowcounter).DeviceName = "SET_TEMPERATURE" Then
                        dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.OFF) = ""

                    Else
                        dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.OFF) = TempToView(m_listObjTempTimer.Item(rowcounter).Temp_Of)

                    End If
                    If m_listObjTempTimer.Item(rowcounter).CheckBox1 Then
                        ' Each cell receives the masked bit value, not a Boolean. Example: Mode 5
                        ' puts 1, 0 and 4 in the min-vent, natural and tunnel cells.
                        dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.MIN_VENT) = (m_listObjTempTimer.Item(rowcounter).Mode And &H1)
                        dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.NATURAL) = (m_listObjTempTimer.Item(rowcounter).Mode And &H2)
                        dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.TUNNEL) = (m_listObjTempTimer.Item(rowcounter).Mode And &H4)
                    Else
                        ' Blank mode cells are read back by UpdateStruct as not ticked, so these
                        ' rows return with Mode 0.
                        dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.MIN_VENT) = ""
                        dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.NATURAL) = ""
                        dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.TUNNEL) = ""
                    End If
                    ' The option text comes from a key built from Ooption. Example: a fan with
                    ' Ooption 1 shows PP_TempTimerComboFan1, and a cool pad with Ooption 4 shows
                    ' PP_TempTimerComboOther4.
                    If m_listObjTempTimer.Item(rowcounter).ComboBox Then
                        Dim deviceName As String = m_listObjTempTimer.Item(rowcounter).DeviceName
                        If deviceName = "StirFan" OrElse deviceName = "TunnelFan" OrElse deviceName = "ExhaustFan" Then
                            dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.OPTIONN) = Language("PP_TempTimerComboFan" + m_listObjTempTimer.Item(rowcounter).Ooption.ToString)
                        Else
                            dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.OPTIONN) = Language("PP_TempTimerComboOther" + m_listObjTempTimer.Item(rowcounter).Ooption.ToString)
                        End If
                    Else
                        dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.OPTIONN) = ""
                    End If

                Next
            Else
                ' Same as above without the natural column, so bit &H2 of Mode is not shown in
                ' this layout.
                For rowcounter = 0 To m_listObjTempTimer.Count - 1 Step 1
                    dg_table.Item(rowcounter, COULMNS_NAME.DEVICE) = m_listObjTempTimer.Item(rowcounter).DeviceName_Num
                    dg_table.Item(rowcounter, COULMNS_NAME.ONN) = TempToView(m_listObjTempTimer.Item(rowcounter).Temp_On)

                    If m_listObjTempTimer.Item(rowcounter).DeviceName = "SET_TEMPERATURE" Then
                        dg_table.Item(rowcounter, COULMNS_NAME.OFF) = ""

                    Else
                        dg_table.Item(rowcounter, COULMNS_NAME.OFF) = TempToView(m_listObjTempTimer.Item(rowcounter).Temp_Of)

                    End If
                    If m_listObjTempTimer.Item(rowcounter).CheckBox1 Then
                        dg_table.Item(rowcounter, COULMNS_NAME.MIN_VENT) = (m_listObjTempTimer.Item(rowcounter).Mode And &H1)
                        dg_table.Item(rowcounter, COULMNS_NAME.TUNNEL) = (m_listObjTempTimer.Item(rowcounter).Mode And &H4)
                    Else
                        dg_table.Item(rowcounter, COULMNS_NAME.MIN_VENT) = ""
                        dg_table.Item(rowcounter, COULMNS_NAME.TUNNEL) = ""
                    End If
                    If m_listObjTempTimer.Item(rowcounter).ComboBox Then
                        Dim deviceName As String = m_listObjTempTimer.Item(rowcounter).DeviceName
                        If deviceName = "StirFan" OrElse deviceName = "TunnelFan" OrElse deviceName = "ExhaustFan" Then
                            dg_table.Item(rowcounter, COULMNS_NAME.OPTIONN) = Language("PP_TempTimerComboFan" + m_listObjTempTimer.Item(rowcounter).Ooption.ToString)
                        Else
                            dg_table.Item(rowcounter, COULMNS_NAME.OPTIONN) = Language("PP_TempTimerComboOther" + m_listObjTempTimer.Item(rowcounter).Ooption.ToString)
                        End If
                    Else
                        dg_table.Item(rowcounter, COULMNS_NAME.OPTIONN) = ""
                    End If

                Next

            End If
            ' Runs after every cell is filled; ValueValidation later restores rejected or blank
            ' entries from help_array.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Reads the edited table back into the list by row index, so the table must have one row per
    ''' list entry in the same order.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim mode As Byte = 0
        Dim rowcounter As Int16
        Try
            If MemoryVersion >= 17 Then
                For rowcounter = 0 To m_listObjTempTimer.Count - 1 Step 1
                    m_ObjTempTimer = m_listObjTempTimer.Item(rowcounter)
                    ' Removing and then reinserting at the same index keeps the count and order
                    ' unchanged during the loop, and puts the edited copy in place of the original
                    ' value.
                    m_listObjTempTimer.RemoveAt(rowcounter)
                    ' TempToTransmit converts the view value back to controller units, reversing
                    ' TempToView.
                    m_ObjTempTimer.Temp_On = TempToTransmit(dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.ONN))

                    If (dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.OFF) <> "") Then
                        m_ObjTempTimer.Temp_Of = TempToTransmit(dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.OFF))
                    Else
                        ' A blank OFF cell, as on the set-temperature row, is stored as 0.
                        m_ObjTempTimer.Temp_Of = 0
                    End If
                    ' A checkbox counts as ticked when its text is neither "False" nor blank.
                    ' Example: min vent and tunnel ticked with natural clear gives 1 + 4 = 5.
                    mode = 0
                    If ((dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.MIN_VENT) <> "False") And (dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.MIN_VENT) <> "")) Then
                        mode = 1
                    End If

                    If ((dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.NATURAL) <> "False") And (dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.NATURAL) <> "")) Then
                        mode = mode + 2
                    End If
                    If ((dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.TUNNEL) <> "False") And (dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.TUNNEL) <> "")) Then
                        mode = mode + 4
                    End If
                    m_ObjTempTimer.Mode = mode

                    ' The byte is taken from the display grid's cell, since the table cell holds
                    ' the language text; a blank option column gives 0.
                    If (dg_table.Item(rowcounter, COULMNS_NAME_NATURAL.OPTIONN) <> "") Then
                        m_ObjTempTimer.Ooption = dg_display.Item(rowcounter, COULMNS_NAME_NATURAL.OPTIONN)
                    Else
                        m_ObjTempTimer.Ooption = 0
                    End If

                    m_listObjTempTimer.Insert(rowcounter, m_ObjTempTimer)

                Next
            Else
                ' Below version 17 only bits &H1 and &H4 are formed, so Mode ends up as 0, 1, 4 or
                ' 5, and any natural bit received earlier is dropped.
                For rowcounter = 0 To m_listObjTempTimer.Count - 1 Step 1
                    m_ObjTempTimer = m_listObjTempTimer.Item(rowcounter)
                    m_listObjTempTimer.RemoveAt(rowcounter)
                    m_ObjTempTimer.Temp_On = TempToTransmit(dg_table.Item(rowcounter, COULMNS_NAME.ONN))

                    If (dg_table.Item(rowcounter, COULMNS_NAME.OFF) <> "") Then
                        m_ObjTempTimer.Temp_Of = TempToTransmit(dg_table.Item(rowcounter, COULMNS_NAME.OFF))
                    Else
                        m_ObjTempTimer.Temp_Of = 0
                    End If

                    If ((dg_table.Item(rowcounter, COULMNS_NAME.MIN_VENT) <> "False") And (dg_table.Item(rowcounter, COULMNS_NAME.MIN_VENT) <> "")) Then
                        If ((dg_table.Item(rowcounter, COULMNS_NAME.TUNNEL) <> "False") And (dg_table.Item(rowcounter, COULMNS_NAME.TUNNEL) <> "")) Then
                            m_ObjTempTimer.Mode = 5
                        Else
                            m_ObjTempTimer.Mode = 1
                        End If
                    Else
                        If ((dg_table.Item(rowcounter, COULMNS_NAME.TUNNEL) <> "False") And (dg_table.Item(rowcounter, COULMNS_NAME.TUNNEL) <> "")) Then
                            m_ObjTempTimer.Mode = 4
                        Else
                            m_ObjTempTimer.Mode = 0
                        End If

                    End If
                    If (dg_table.Item(rowcounter, COULMNS_NAME.OPTIONN) <> "") Then
                        m_ObjTempTimer.Ooption = dg_display.Item(rowcounter, COULMNS_NAME.OPTIONN)
                    Else
                        m_ObjTempTimer.Ooption = 0
                    End If

                    m_listObjTempTimer.Insert(rowcounter, m_ObjTempTimer)

                Next

            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region
#Region "Helpers"

    ''' <summary>
    ''' Runs for one edited cell. Checkbox and combo columns are skipped. A blank entry restores the
    ''' previous value from help_array. Otherwise the ON or OFF value is range-checked by
    ''' DeviceName, and a rejected value shows PB_Message5 with its limits and is restored.
    ''' SET_TEMPERATURE and any unlisted key match no case, so a non-blank entry there is left as
    ''' typed.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim Min_Value As Object = 0
        Dim Max_Value As Object = 0
        ' DiffStatic is the gap, converted to view units, that must separate ON and OFF.
        Dim DiffStatic As Object = DiffToView(0.3)
        ' The newly typed value, taken before any restore or adjustment.
        Dim sentence As Object = dg_table.Item(row_num, col_num)
        If MemoryVersion >= 17 Then
            If ((col_num = 3) Or (col_num = 4) Or (col_num = 5) Or (col_num = 6)) Then
                Exit Sub
            End If
        Else
            If ((col_num = 3) Or (col_num = 4) Or (col_num = 5)) Then
                Exit Sub
            End If

        End If
        ' Restores the value this cell last held.
        If sentence.ToString = "" Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        Select Case m_listObjTempTimer.Item(row_num).DeviceName
            ' For these rows OFF is kept below ON by at least DiffStatic.
            Case "StirFan", "TunnelFan", "ExhaustFan", "CoolPad", "Fogger", "CurtainOpen"
                Select Case col_num
                    Case COULMNS_NAME.ONN
                        ' The lower limit for ON is 0.8 from memory version 25 and 0.5 below it;
                        ' the upper limit is 50, and both pass through TempToView.
                        If MemoryVersion >= 25 Then
                            Min_Value = TempToView(0.8)  ' min change temperature for Navaro and Aspen
                        Else
                            Min_Value = TempToView(0.5)                      ' min change temperature for MG
                        End If

                        Max_Value = TempToView(50)                       ' max set temp for MG
                        If (Not CheckMinMaxValue(sentence, Min_Value, Max_Value)) Then
                            ShowMinMaxMsg(Language("PB_Message5"), Min_Value, Max_Value)
                            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                        Else
                            ' Example with a gap of 0.3: ON set to 22.0 while OFF is 25.0 gives
                            ' 22.3 <= 25.0, so OFF is pulled down to 21.7. Both the new ON and the
                            ' moved OFF are recorded in help_array.
                            If ((Val(dg_table.Item(row_num, col_num)) + DiffStatic) <= Val(dg_table.Item(row_num, COULMNS_NAME.OFF))) Then
                                dg_table.Item(row_num, COULMNS_NAME.OFF) = sentence - DiffStatic
                                help_array(row_num, COULMNS_NAME.OFF) = dg_table.Item(row_num, COULMNS_NAME.OFF)
                            End If
                            help_array(row_num, col_num) = sentence
                        End If
                    ' OFF may range from 0.5 up to ON minus the gap; an ON of 22.0 allows OFF up
                    ' to 21.7.
                    Case COULMNS_NAME.OFF
                        Min_Value = TempToView(0.5)                      ' min change temperature for MG
                        Max_Value = Val(dg_table.Item(row_num, COULMNS_NAME.ONN)) - DiffStatic                       ' get_set_temp @ new module befor
                        If (Not CheckMinMaxValue(sentence, Min_Value, Max_Value)) Then
                            ShowMinMaxMsg(Language("PB_Message5"), Min_Value, Max_Value)
                            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                        End If
                End Select
            ' Heat rows use the opposite direction: OFF is kept above ON.
            Case "Heat", "RadiantLow"
                Select Case col_num
                    Case COULMNS_NAME.ONN
                        If MemoryVersion >= 25 Then
                            Min_Value = TempToView(0.8)  ' min change temperature for Navaro and Aspen
                        Else
                            Min_Value = TempToView(0.5)     ' min change temperature for MG
                        End If

                        ' Heat ON may not exceed the set temperature captured on receive.
                        Max_Value = TempToView(Set_Temp_On)
                        If (Not CheckMinMaxValue(sentence, Min_Value, Max_Value)) Then
                            ShowMinMaxMsg(Language("PB_Message5"), Min_Value, Max_Value)
                            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                        Else
                            ' When ON reaches OFF minus the gap, OFF is pushed up to ON plus the
                            ' gap. With OFF 20.0 and a new ON of 20.5, 20.5 >= 19.7, so OFF
                            ' becomes 20.8.
                            If ((Val(dg_table.Item(row_num, col_num)) + DiffStatic) >= Val(dg_table.Item(row_num, COULMNS_NAME.OFF))) Then
                                dg_table.Item(row_num, COULMNS_NAME.OFF) = Val(sentence) + DiffStatic
                                help_array(row_num, COULMNS_NAME.OFF) = dg_table.Item(row_num, COULMNS_NAME.OFF)
                            End If
                            help_array(row_num, col_num) = sentence
                        End If
                    ' OFF must lie between ON plus the gap and 50; an ON of 20.0 requires OFF of
                    ' at least 20.3.
                    Case COULMNS_NAME.OFF

                        Min_Value = Val(dg_table.Item(row_num, COULMNS_NAME.ONN)) + DiffStatic
                        Max_Value = TempToView(50)                      ' max set temp for MG
                        If (Not CheckMinMaxValue(sentence, Min_Value, Max_Value)) Then
                            ShowMinMaxMsg(Language("PB_Message5"), Min_Value, Max_Value)
                            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                        End If
                End Select


            ' Tunnel and natural rows follow the same rule as the fan rows, with OFF kept below ON
            ' by the gap.
            Case "TUNNEL_SETTING", "NATURAL_SETTING"
                Select Case col_num
                    Case COULMNS_NAME.ONN
                        If MemoryVersion >= 25 Then
                            Min_Value = TempToView(0.8)     ' min change temperature for Navaro and Aspen
                        Else
                            Min_Value = TempToView(0.5)     ' min change temperature for MG
                        End If

                        Max_Value = TempToView(50)                       ' max set temp for MG

                        If (Not CheckMinMaxValue(sentence, Min_Value, Max_Value)) Then
                            ShowMinMaxMsg(Language("PB_Message5"), Min_Value, Max_Value)
                            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                        Else
                            If ((Val(dg_table.Item(row_num, col_num)) + DiffStatic) <= Val(dg_table.Item(row_num, COULMNS_NAME.OFF))) Then
                                dg_table.Item(row_num, COULMNS_NAME.OFF) = sentence - DiffStatic
                                help_array(row_num, COULMNS_NAME.OFF) = dg_table.Item(row_num, COULMNS_NAME.OFF)
                            End If
                            help_array(row_num, col_num) = sentence
                        End If
                    Case COULMNS_NAME.OFF
                        Min_Value = TempToView(0.5)                      ' min change temperature for MG
                        Max_Value = Val(dg_table.Item(row_num, COULMNS_NAME.ONN)) - DiffStatic                       ' get_set_temp @ new module befor
                        If (Not CheckMinMaxValue(sentence, Min_Value, Max_Value)) Then
                            ShowMinMaxMsg(Language("PB_Message5"), Min_Value, Max_Value)
                            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                        End If
                End Select
        End Select

    End Sub

#End Region
End Class
