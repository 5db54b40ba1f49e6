' Reads a two-slot emergency backup status record and shows it in a read-only grid of two columns
' and seven rows. CopyData fills the private EmergencyStatus_Struct from conv_buf for table
' version 1. ConvertDataFromStructureToDataTable then writes captions in column 0 and values in
' column 1: slot temperatures in rows 0 and 1, P_Set in row 2, battery states in rows 3 and 4, and
' cycle on and off times in rows 5 and 6. The shown slots come from EmergencyCardsData when it
' holds cards, and otherwise from the configurator's emergency card count.
#Region " Imports "
Imports System.Windows.Forms
Imports DalnoMex
#End Region
''' <summary>
''' VBFixedArray(1) gives each array bounds 0 to 1, and Initialize must allocate them because a
''' structure's arrays start as Nothing.
''' </summary>
Friend Structure EmergencyStatus_Struct
    <VBFixedArray(1)> Dim Battery() As Byte
    Dim Cycle_On As Short
    Dim Cycle_Off As Short
    Dim P_Set As Single
    <VBFixedArray(1)> Dim temp() As Single

    Public Sub Initialize()
        ReDim Battery(1)
        ReDim temp(1)
    End Sub
End Structure

Public Class EmergencyStatus
    Inherits cPlatinumProTable
    Private emerg As EmergencyStatus_Struct
    ''' <summary>
    ''' Its count selects the display path; the constructor sets it to 0, so the configurator path
    ''' is used until the property is set.
    ''' </summary>
    Private _EmergencyCardsData As Ralsator.modConsts.Relay_Card_Info

    ''' <summary>
    ''' Typed Object but stored in a Relay_Card_Info field, so any value set here must convert to
    ''' that structure.
    ''' </summary>
    Public Property EmergencyCardsData() As Object
        Get
            Return _EmergencyCardsData
        End Get
        Set(ByVal value As Object)
            _EmergencyCardsData = value
        End Set
    End Property

    Sub New()
        MyBase.New()
        m_intTableCommandID = 78
        emerg.Initialize()
        _EmergencyCardsData.count = 0
        _ShowColumnsHeader = False
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only version 1 is handled; any other Table_Version copies nothing and leaves the
        ' previous values.
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' Offsets into conv_buf follow the field sizes: bytes at 1 and 2, Shorts at 3 and 5, the
    ''' Single P_Set at 7, and temperatures at 11 and 15, ending at byte 18. Offset 0 is not read.
    ''' The same calls serve both directions, chosen by data_direction.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Utilities.ElementConverter(conv_buf, emerg.Battery(0), data_direction, 1)
        Utilities.ElementConverter(conv_buf, emerg.Battery(1), data_direction, 2)
        Utilities.ElementConverter(conv_buf, emerg.Cycle_On, data_direction, 3)
        Utilities.ElementConverter(conv_buf, emerg.Cycle_Off, data_direction, 5)
        Utilities.ElementConverter(conv_buf, emerg.P_Set, data_direction, 7)
        Utilities.ElementConverter(conv_buf, emerg.temp(0), data_direction, 11)
        Utilities.ElementConverter(conv_buf, emerg.temp(1), data_direction, 15)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        ' Applies a one-decimal format to rows 0 and 2 of column 1, which hold the first slot's
        ' temperature and P_Set.
        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(2, 1) = "{0:0.0}"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 7
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim indx As Integer

        ' Captions come from keys PP_Backup_Status_Caption0 to 6, one for each row.
        For indx = 0 To m_intTableTotalRows - 1
            dg_table.AddData(Language("PP_Backup_Status_Caption" & indx), indx, 0)
        Next


        If _EmergencyCardsData.count = 0 Then
            UpdateDataGrid_withSwitchCard(dg_table)
        Else
            UpdateDataGrid_withPCI(dg_table)
        End If
        dg_table.AddData(TempToView(emerg.P_Set, False), 2, 1)
        dg_table.AddData(emerg.Cycle_On, 5, 1)
        dg_table.AddData(emerg.Cycle_Off, 6, 1)
    End Sub

    ''' <summary>
    ''' Rows 0, 1, 3 and 4 start as n/a and are overwritten only for slots that have a card. With
    ''' one card, location 7 maps to slot 0 and location 8 to slot 1; any other location leaves i at
    ''' 0. With more cards, each index is its own slot. A temperature of exactly 100 shows as ---,
    ''' and a battery value other than 0, 1 or 2 leaves n/a in place.
    ''' </summary>
    Private Sub UpdateDataGrid_withPCI(ByRef dg_table As datagridTable)

        Dim ind As Integer
        Dim i As Integer

        dg_table.AddData(Language("PP_na"), 0, 1)
        dg_table.AddData(Language("PP_na"), 1, 1)
        dg_table.AddData(Language("PP_na"), 3, 1)
        dg_table.AddData(Language("PP_na"), 4, 1)

        For ind = 0 To _EmergencyCardsData.count - 1
            If _EmergencyCardsData.count = 1 Then
                If _EmergencyCardsData.card_location(0) = 7 Then
                    i = 0
                End If
                If _EmergencyCardsData.card_location(0) = 8 Then
                    i = 1
                End If
            Else
                i = ind
            End If
            If emerg.temp(i) = 100 Then
                dg_table.AddData("---", i, 1)
            Else
                dg_table.AddData(TempToView(emerg.temp(i), False), i, 1)
            End If
            If emerg.Battery(i) = 0 Then
                dg_table.AddData(Language("PP_Backup_Status_Batt0"), i + 3, 1)
            ElseIf emerg.Battery(i) = 1 Then
                dg_table.AddData(Language("PP_Backup_Status_Batt1"), i + 3, 1)
            ElseIf emerg.Battery(i) = 2 Then
                dg_table.AddData(Language("PP_Backup_Status_Batt2"), i + 3, 1)
            End If
        Next


    End Sub

    ''' <summary>
    ''' Uses the configurator's emergency card count. A count of 2 shows both slots, and 1 shows
    ''' slot 0 with the slot 1 rows set to n/a. Any other count, including 0, shows slot 1 with the
    ''' slot 0 rows set to n/a. A temperature of exactly 100 shows as n/a, and a battery value
    ''' outside 0 to 2 writes nothing to its row.
    ''' </summary>
    Private Sub UpdateDataGrid_withSwitchCard(ByRef dg_table As datagridTable)
        Dim one_card_only As Boolean

        If m_objConfigurator.TotalEmergencyCard = 2 Then
            For indx As Integer = 0 To 1
                If emerg.temp(indx) = 100 Then
                    dg_table.AddData(Language("PP_na"), indx, 1)
                Else
                    dg_table.AddData(TempToView(emerg.temp(indx), False), indx, 1)
                End If

                If emerg.Battery(indx) = 0 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt0"), indx + 3, 1)
                ElseIf emerg.Battery(indx) = 1 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt1"), indx + 3, 1)
                ElseIf emerg.Battery(indx) = 2 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt2"), indx + 3, 1)
                End If

            Next

        Else  'if there is one emergency card
            If m_objConfigurator.TotalEmergencyCard = 1 And m_objConfigurator.TotalEmergencyCard Mod 2 <> 0 Then
                one_card_only = True
            End If

            If one_card_only Then
                If emerg.temp(0) = 100 Then
                    dg_table.AddData(Language("PP_na"), 0, 1)
                Else
                    dg_table.AddData(TempToView(emerg.temp(0), False), 0, 1)
                End If

                If emerg.Battery(0) = 0 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt0"), 3, 1)
                ElseIf emerg.Battery(0) = 1 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt1"), 3, 1)
                ElseIf emerg.Battery(0) = 2 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt2"), 3, 1)
                End If

                dg_table.AddData(Language("PP_na"), 1, 1)
                dg_table.AddData(Language("PP_na"), 4, 1)
            Else  'if there is only one emargency card ---2--- not POSSIBLE
                If emerg.temp(1) = 100 Then
                    dg_table.AddData(Language("PP_na"), 1, 1)
                Else
                    dg_table.AddData(TempToView(emerg.temp(1), False), 1, 1)
                End If

                If emerg.Battery(1) = 0 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt0"), 4, 1)
                ElseIf emerg.Battery(1) = 1 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt1"), 4, 1)
                ElseIf emerg.Battery(1) = 2 Then
                    dg_table.AddData(Language("PP_Backup_Status_Batt2"), 4, 1)
                End If

                dg_table.AddData(Language("PP_na"), 0, 1)
                dg_table.AddData(Language("PP_na"), 3, 1)

            End If


        End If


    End Sub

End Class
