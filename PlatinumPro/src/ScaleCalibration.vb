' Reads scale calibration records for analog-input channels and shows them in a grid; each record
' holds a device ID, an offset, a factor and a channel. InitializeTable must run first. From the
' controller type and memory version it sets PRO_Controllers and AddOffset, and it works out the
' expected buffer size and, for non-PRO layouts, TotalChannel. CopyDataForReceive then decodes
' that many records from conv_buf into the list. SetRowsAndColsNum sizes the grid from the same
' flags, and ConvertDataFromStructureToDataTable fills one row per record.
Option Explicit On
Imports DalnoMex
Imports VelvonoControllerConfiguration
Imports ZalviNo.Charts
Imports SolnoLio
Public Class ScaleCalibration
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Scratch record, reused for each record during decoding and display.
    ''' </summary>
    Private m_structScaleCalibrationData As structScaleCalibration
    ''' <summary>
    ''' Decoded records in buffer order; row i of the grid shows item i.
    ''' </summary>
    Private m_listStructScaleCalibrationData As List(Of structScaleCalibration)
    Public Structure structScaleCalibration
        Dim DeviceID As Integer
        Dim Offset As Short
        Dim Factor As Single
        Dim Channel As Byte
    End Structure
    ''' <summary>
    ''' Channel count built from AI card subtypes, used only by non-PRO layouts of table version 3
    ''' and up.
    ''' </summary>
    Dim TotalChannel As Short = Nothing
    Dim PRO_Controllers As Boolean
    Dim AddOffset As Boolean

    Public Sub New()
        m_intTableCommandID = 17
        _ShowColumnsHeader = True
        m_listStructScaleCalibrationData = New List(Of structScaleCalibration)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalTableDataSize = 0
        TotalChannel = 0
        AddOffset = False
        Dim CardSubType As Byte
        ' PRO types set both flags. DIR or IND_SCALE below memory version 22 counts as PRO with no
        ' offset; from version 26 it counts as PRO with an offset. Versions 22 to 25, and all
        ' other types, are non-PRO with an offset unless the type is CP. For example, IND_SCALE at
        ' version 24 gives PRO_Controllers False and AddOffset True.
        Select Case m_enumPlatinumType
            Case ControllerType.PRO_IND, ControllerType.PRO_DIR, ControllerType.PRO_DIR_C, ControllerType.PRO_RTD, ControllerType.PRO_PWM, ControllerType.PRO_PWM_RT, ControllerType.PRO_DIR_C24, ControllerType.PRO_DIR_C6
                PRO_Controllers = True
                AddOffset = True
            Case Else
                Select Case (m_enumPlatinumType = ControllerType.DIR Or m_enumPlatinumType = ControllerType.IND_SCALE) And m_intMemoryVersion < 22
                    Case True
                        PRO_Controllers = True
                    Case Else
                        Select Case (m_enumPlatinumType = ControllerType.DIR Or m_enumPlatinumType = ControllerType.IND_SCALE) And m_intMemoryVersion >= 26
                            Case True
                                PRO_Controllers = True
                                AddOffset = True
                            Case Else
                                PRO_Controllers = False
                                AddOffset = m_enumPlatinumType <> ControllerType.CP
                        End Select
                End Select
        End Select
        ' The size is reset to zero above and then accumulated here, so repeated initialization
        ' does not add twice.
        Select Case Table_Version
            Case 1, 2
                m_intTotalTableDataSize = m_intRecordSize * m_objConfigurator.TotalCardChannels(CARD_KIND.AI)
            Case Else
                Select Case PRO_Controllers
                    Case True
                        m_intTotalTableDataSize = m_intRecordSize * m_objConfigurator.TotalCardChannels(CARD_KIND.AI)
                    Case Else
                        For i As Integer = 0 To m_objConfigurator.TotalCards(CARD_KIND.AI) - 1
                            CardSubType = m_objConfigurator.CardSubType(CARD_KIND.AI, i)
                            ' Subtype 1 contributes 6 channels and subtypes 104 and 105 contribute
                            ' 2; any other subtype adds nothing. For example, cards of subtypes 1
                            ' and 104 give TotalChannel 8 and a size of 8 records.
                            Select Case CardSubType
                                Case 1
                                    m_intTotalTableDataSize += m_intRecordSize * 6
                                    TotalChannel += 6
                                Case 104, 105
                                    m_intTotalTableDataSize += m_intRecordSize * 2
                                    TotalChannel += 2
                            End Select
                        Next
                End Select

        End Select
    End Sub
    ''' <summary>
    ''' Record counts here must match InitializeTable's sizing, so it must use the same
    ''' Table_Version and PRO_Controllers values; the list is cleared first so a second receive does
    ''' not append.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim i As Integer
        Dim consttemp As Integer = 1
        m_listStructScaleCalibrationData.Clear()
        Select Case Table_Version
            Case 1, 2
                For i = 0 To m_objConfigurator.TotalCardChannels(CARD_KIND.AI) - 1
                    ' Resetting the structure to its defaults keeps no field from the previous
                    ' record.
                    m_structScaleCalibrationData = Nothing
                    ' The fields are read in this fixed order for each record, so reordering these
                    ' calls changes which value lands in which field.
                    ElementConverterA(conv_buf, m_structScaleCalibrationData.DeviceID, DataDirection.ToStructure, consttemp)
                    ElementConverterA(conv_buf, m_structScaleCalibrationData.Offset, DataDirection.ToStructure, consttemp)
                    ElementConverterA(conv_buf, m_structScaleCalibrationData.Factor, DataDirection.ToStructure, consttemp)
                    ElementConverterA(conv_buf, m_structScaleCalibrationData.Channel, DataDirection.ToStructure, consttemp)
                    ' The channel read from the buffer is shifted by one for display, so a stored
                    ' 0 shows as 1.
                    m_structScaleCalibrationData.Channel += CByte(1)
                    m_listStructScaleCalibrationData.Add(m_structScaleCalibrationData)
                Next i
            Case Else
                Select Case PRO_Controllers
                    Case True
                        For i = 0 To m_objConfigurator.TotalCardChannels(CARD_KIND.AI) - 1
                            m_structScaleCalibrationData = Nothing
                            ElementConverterA(conv_buf, m_structScaleCalibrationData.DeviceID, DataDirection.ToStructure, consttemp)
                            ElementConverterA(conv_buf, m_structScaleCalibrationData.Offset, DataDirection.ToStructure, consttemp)
                            ElementConverterA(conv_buf, m_structScaleCalibrationData.Factor, DataDirection.ToStructure, consttemp)
                            ElementConverterA(conv_buf, m_structScaleCalibrationData.Channel, DataDirection.ToStructure, consttemp)
                            m_structScaleCalibrationData.Channel += CByte(1)
                            m_listStructScaleCalibrationData.Add(m_structScaleCalibrationData)
                        Next i
                    Case Else
                        ' Non-PRO layouts read only the channels counted from supported card
                        ' subtypes, not every AI channel.
                        For i = 0 To TotalChannel - 1
                            m_structScaleCalibrationData = Nothing
                            ElementConverterA(conv_buf, m_structScaleCalibrationData.DeviceID, DataDirection.ToStructure, consttemp)
                            ElementConverterA(conv_buf, m_structScaleCalibrationData.Offset, DataDirection.ToStructure, consttemp)
                            ElementConverterA(conv_buf, m_structScaleCalibrationData.Factor, DataDirection.ToStructure, consttemp)
                            ElementConverterA(conv_buf, m_structScaleCalibrationData.Channel, DataDirection.ToStructure, consttemp)
                            m_structScaleCalibrationData.Channel += CByte(1)
                            m_listStructScaleCalibrationData.Add(m_structScaleCalibrationData)
                        Next i
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' The whole grid is set read-only; the offset column gets a header and integer format only
    ''' when AddOffset is set.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Channel")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Type")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_Factor")
        If AddOffset Then
            dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Offset")
            dg_display.ColumnFormat(3) = "{0:0}"
            dg_display.TheDataGrid.Columns(3).ReadOnly = True
        End If
        ' This relies on SetRowsAndColsNum having set m_intTableTotalColumns.
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next i
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True

        ' On version 3.01 and up, the factor column is also marked read-only explicitly.
        If m_boolPlatinumVersion301AndUp Then
            dg_display.TheDataGrid.Columns(2).ReadOnly = True
        End If

        Return True
    End Function
    ''' <summary>
    ''' The row count must not exceed the number of decoded records, because display indexes the
    ''' list by row. CP always gets 3 columns. Non-CP tables get 4, except PRO layouts of version 3
    ''' and up without an offset.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Select Case Table_Version
            Case 1, 2
                m_intTableTotalRows = m_objConfigurator.TotalCardChannels(CARD_KIND.AI)
                Select Case m_enumPlatinumType
                    Case ControllerType.CP
                        m_intTableTotalColumns = 3
                    Case Else
                        m_intTableTotalColumns = 4
                End Select
            Case Else
                Select Case m_enumPlatinumType
                    Case ControllerType.CP
                        m_intTableTotalColumns = 3
                        m_intTableTotalRows = TotalChannel
                    Case Else
                        Select Case PRO_Controllers
                            Case False
                                m_intTableTotalColumns = 4
                                m_intTableTotalRows = TotalChannel
                            Case Else
                                ' Only the PRO branch here ties the column count to AddOffset.
                                Select Case AddOffset
                                    Case True
                                        m_intTableTotalColumns = 4
                                    Case Else
                                        m_intTableTotalColumns = 3

                                End Select
                                m_intTableTotalRows = m_objConfigurator.TotalCardChannels(CARD_KIND.AI)
                        End Select
                End Select

        End Select
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim CurrFactor As Object
        Dim format As String = "{0:0}"

        ' Column 0 shows the channel, column 1 the device group display name plus device number,
        ' column 2 the formatted factor, and column 3 the offset when AddOffset is set.
        For i As Integer = 0 To m_intTableTotalRows - 1
            m_structScaleCalibrationData = m_listStructScaleCalibrationData.Item(i)
            dg_table.Item(i, 0, -1) = m_structScaleCalibrationData.Channel
            dg_table.Item(i, 1, -1) = m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(m_structScaleCalibrationData.DeviceID)) + " " + CStr(CInt(m_objDevicesGroupsManager.DeviceNumber(m_structScaleCalibrationData.DeviceID)))
            ' A Scale device's factor is shown as a whole number, and other groups use three
            ' decimals. For example, a factor of 1.5 shows as "1.000" for Scale is not the case;
            ' it shows as "2", while a non-Scale device shows "1.500".
            Select Case m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(m_structScaleCalibrationData.DeviceID))
                Case "Scale"
                    format = "{0:0}"
                Case Else
                    format = "{0:0.000}"
            End Select

            CurrFactor = m_structScaleCalibrationData.Factor
            Select Case WeightUnit
                Case WeightUnits.Kg
                    ' The stored factor is lb-based. For example, a factor of 220.46 shows as
                    ' 100.000 in kg.
                    CurrFactor /= 2.2046 'convert lb to kg
            End Select
            dg_table.Item(i, 2, -1) = CStr(String.Format(format, CurrFactor))
            ' The offset is written only when the offset column exists, matching
            ' PrepareGridForDisplay.
            Select Case AddOffset
                Case True
                    dg_table.Item(i, 3, -1) = m_structScaleCalibrationData.Offset
            End Select


        Next i
        MyBase.UpdateHelpArray(dg_table)

    End Sub

End Class
