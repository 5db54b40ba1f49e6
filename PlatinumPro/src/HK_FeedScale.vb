' Reads one feed scale record into a private structure and shows it as a read-only grid of labels
' and values. CopyData moves each field between conv_buf and the structure in a fixed order, and
' adds the Active and Interlock bytes only when MemoryVersion is 20 or more. SetRowsAndColsNum
' sizes the grid from Table_Version. ConvertDataFromStructureToDataTable must then fill exactly
' that many rows, and shows each byte through a language key built from a prefix and the number.
Imports DalnoMex

Public Class HK_FeedScale
    Inherits cPlatinumProTable
    Private m_structHK As HK_FeedScaleStruct

    Private Structure HK_FeedScaleStruct
        Public Weight As Single '#1
        Public Status As Byte '#2
        Public Hopper As Byte '#3
        Public Intermediate As Byte '#4
        Public Auger_1 As Byte
        Public Auger_2 As Byte
        Public Auger_3 As Byte
        Public Auger_4 As Byte
        Public Valve As Byte
        Public Alarm As Byte
        Public Active As Byte
        Public Interlock As Byte
    End Structure
    ''' <summary>
    ''' The record size is taken from the whole structure, Active and Interlock included, whatever
    ''' MemoryVersion turns out to be.
    ''' </summary>
    Sub New()
        m_intTableCommandID = 287
        _ShowColumnsHeader = False
        struct_size = Utilities.SizeOf(m_structHK)
        m_intRecordSize = struct_size
    End Sub


    ''' <summary>
    ''' Every call shares the cursor j, which starts at 1, so the calls must keep this order: moving
    ''' one shifts every field after it. The same sequence serves both directions given by
    ''' data_direction.
    ''' </summary>
    Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim j As Integer
        j = 1
        Utilities.ElementConverterA(conv_buf, m_structHK.Weight, data_direction, j)

        Utilities.ElementConverterA(conv_buf, m_structHK.Status, data_direction, j)
        Utilities.ElementConverterA(conv_buf, m_structHK.Hopper, data_direction, j)
        Utilities.ElementConverterA(conv_buf, m_structHK.Intermediate, data_direction, j)

        Utilities.ElementConverterA(conv_buf, m_structHK.Auger_1, data_direction, j)
        Utilities.ElementConverterA(conv_buf, m_structHK.Auger_2, data_direction, j)
        Utilities.ElementConverterA(conv_buf, m_structHK.Auger_3, data_direction, j)
        Utilities.ElementConverterA(conv_buf, m_structHK.Auger_4, data_direction, j)
        Utilities.ElementConverterA(conv_buf, m_structHK.Valve, data_direction, j)
        Utilities.ElementConverterA(conv_buf, m_structHK.Alarm, data_direction, j)
        ' Active and Interlock come last, so a layout below version 20 ends after Alarm and leaves
        ' these two fields as they were.
        If MemoryVersion >= 20 Then
            Utilities.ElementConverterA(conv_buf, m_structHK.Active, data_direction, j)
            Utilities.ElementConverterA(conv_buf, m_structHK.Interlock, data_direction, j)
        End If

    End Sub
    Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function
    ''' <summary>
    ''' This count must agree with the Select Case below: version 1 writes rows 0 to 9, and any
    ''' other version writes rows 0 to 11.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        If Table_Version <> 1 Then
            m_intTableTotalRows = 12
        Else
            m_intTableTotalRows = 10
        End If
    End Sub
    ''' <summary>
    ''' Column 0 gets labels and column 1 values. Only Weight goes through WeightToView. Every other
    ''' value is a lookup on a prefix plus the byte: Status 3 looks up "HK_FeedScaleStatus3", and an
    ''' auger value of 1 looks up "HK_FeedScaleOffOn1".
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)


        Select Case Table_Version
            Case 1

                ' Version 1 has no Active or Interlock rows, so the hopper sensor, intermediate
                ' and alarm rows sit at 7 to 9.
                dg_table(0, 0) = Language("m_structHK_FeedScale.Status")
                dg_table(1, 0) = Language("m_structHK_FeedScale.Weight")

                dg_table(2, 0) = Language("m_structHK_FeedScale.Auger1")
                dg_table(3, 0) = Language("m_structHK_FeedScale.Auger2")
                dg_table(4, 0) = Language("m_structHK_FeedScale.Auger3")
                dg_table(5, 0) = Language("m_structHK_FeedScale.Auger4")

                dg_table(6, 0) = Language("m_structHK_FeedScale.Valve")
                dg_table(7, 0) = Language("m_structHK_FeedScale.HooperSensor")
                dg_table(8, 0) = Language("m_structHK_FeedScale.Intermediate")
                dg_table(9, 0) = Language("m_structHK_FeedScale.Alarm")


                dg_table(0, 1) = Language("HK_FeedScaleStatus" & m_structHK.Status)
                dg_table(1, 1) = WeightToView(m_structHK.Weight)

                dg_table(2, 1) = Language("HK_FeedScaleOffOn" & m_structHK.Auger_1)
                dg_table(3, 1) = Language("HK_FeedScaleOffOn" & m_structHK.Auger_2)
                dg_table(4, 1) = Language("HK_FeedScaleOffOn" & m_structHK.Auger_3)
                dg_table(5, 1) = Language("HK_FeedScaleOffOn" & m_structHK.Auger_4)

                dg_table(6, 1) = Language("HK_FeedScaleOffOn" & m_structHK.Valve)
                dg_table(7, 1) = Language("HK_FeedScaleOpenClose" & m_structHK.Hopper)
                dg_table(8, 1) = Language("HK_FeedScaleOpenClose" & m_structHK.Intermediate)
                dg_table(9, 1) = Language("HK_FeedScaleOffOn" & m_structHK.Alarm)

            ' Active and Interlock take rows 7 and 8 and push the hopper sensor, intermediate and
            ' alarm rows down to 9 to 11.
            Case Else
                dg_table(0, 0) = Language("m_structHK_FeedScale.Status")
                dg_table(1, 0) = Language("m_structHK_FeedScale.Weight")

                dg_table(2, 0) = Language("m_structHK_FeedScale.Auger1")
                dg_table(3, 0) = Language("m_structHK_FeedScale.Auger2")
                dg_table(4, 0) = Language("m_structHK_FeedScale.Auger3")
                dg_table(5, 0) = Language("m_structHK_FeedScale.Auger4")

                dg_table(6, 0) = Language("m_structHK_FeedScale.Valve")
                dg_table(7, 0) = Language("m_structHK_FeedScale.Active")
                dg_table(8, 0) = Language("m_structHK_FeedScale.Interlock")

                dg_table(9, 0) = Language("m_structHK_FeedScale.HooperSensor")
                dg_table(10, 0) = Language("m_structHK_FeedScale.Intermediate")
                dg_table(11, 0) = Language("m_structHK_FeedScale.Alarm")


                dg_table(0, 1) = Language("HK_FeedScaleStatus" & m_structHK.Status)
                dg_table(1, 1) = WeightToView(m_structHK.Weight)

                dg_table(2, 1) = Language("HK_FeedScaleOffOn" & m_structHK.Auger_1)
                dg_table(3, 1) = Language("HK_FeedScaleOffOn" & m_structHK.Auger_2)
                dg_table(4, 1) = Language("HK_FeedScaleOffOn" & m_structHK.Auger_3)
                dg_table(5, 1) = Language("HK_FeedScaleOffOn" & m_structHK.Auger_4)

                dg_table(6, 1) = Language("HK_FeedScaleOffOn" & m_structHK.Valve)
                dg_table(7, 1) = Language("HK_FeedScaleOffOn" & m_structHK.Active)
                ' Interlock uses the open/close key set while Active uses off/on, so the same byte
                ' value can read differently in these two rows.
                dg_table(8, 1) = Language("HK_FeedScaleOpenClose" & m_structHK.Interlock)

                dg_table(9, 1) = Language("HK_FeedScaleOpenClose" & m_structHK.Hopper)
                dg_table(10, 1) = Language("HK_FeedScaleOpenClose" & m_structHK.Intermediate)
                dg_table(11, 1) = Language("HK_FeedScaleOffOn" & m_structHK.Alarm)

        End Select

    End Sub


End Class
