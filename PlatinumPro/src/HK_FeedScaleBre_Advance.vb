' Shows the feed delivery state for a group of line hoppers in a four-column, 18-row read-only
' grid. InitializeTable reads how many line hopper valves exist and sizes the weight array and the
' record to match. PrepareGridForDisplay keeps the display so that each later conversion can
' restyle row 5 as a header. ConvertDataFromStructureToDataTable fills rows 0 to 2 with the active
' line, silo and weights, rows 3 and 4 with the current and next hopper in delivery, and rows 6
' onward with each hopper's weight split into two halves. A byte of 255 shows as "- - -".
Imports DalnoMex

Public Class HK_FeedScaleBre_Advance
    Inherits cPlatinumProTable
    ''' <summary>
    ''' This is a class rather than a structure, so the array can be sized at run time. ReDim takes
    ''' an upper bound, so a TotalHopper of 23 gives 24 weights, indexes 0 to 23.
    ''' </summary>
    Public Class HK_FeedScaleStruct

        Public LineHoppersWeights() As Single
        Public FeedScaleWeight As Single
        Public InterHopperWeight As Single

        Public CurrentRemainingInterHopperEmptyingTime As UInt32
        Public CurrLineHopperRemainingDeliveryLastBatchTimeInSec As UInt32
        Public CurrLineHopperRemainingInsertingFeedGapTimeInSec As UInt32
        Public NextLRemainingInterHopperEmptyingTime As UInt32
        Public NextLineHopperRemainingDeliveryLastBatchTimeInSec As UInt32
        Public NextLineHopperRemainingInsertingFeedGapTimeInSec As UInt32
        Public RemainingFillingAllLineHoppersTimeInSec As UInt32


        Public ActiveLine As Byte
        Public ActiveSiloAuger As Byte
        Public ActiveLineHopperValveForFilling As Byte
        Public CurrLineHopperForDelivery As Byte
        Public NextLineHopperForDelivery As Byte
        Public Stage_Primary As Byte
        Public Stage_Secondary As Byte

        Public CurrentDeliveryState As FEED_DELIVERY_STATE
        Public NextDelivery_State As FEED_DELIVERY_STATE


        Public IsFeedScaleValveOn As Boolean
        Public IsExistAlarmActive As Boolean

        Public Sub New(ByVal TotalHopper As Object)
            ReDim LineHoppersWeights(CInt(TotalHopper))
        End Sub

    End Class

    Private m_structHK As HK_FeedScaleStruct
    Private m_intTotalLineHopperValve As Byte

    Private m_dsply As datagridDisplay

    ''' <summary>
    ''' No record size is set here; that waits for InitializeTable, where the hopper count is known.
    ''' </summary>
    Sub New()
        m_intTableCommandID = 299
        _ShowColumnsHeader = False


    End Sub

    ''' <summary>
    ''' CByte throws an OverflowException if the group reports more than 255 valves. Passing count -
    ''' 1 as the upper bound gives exactly one weight per valve, and a count of 0 gives an empty
    ''' array, so both weight loops skip. The record size is read only after the New, since
    ''' m_structHK is Nothing before it.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalLineHopperValve = CByte(m_objDevicesGroupsManager.MaxDevicesInGroup("LineHopperValve", TypeOfIO.DIGITAL_OUTPUT))

        m_structHK = New HK_FeedScaleStruct(m_intTotalLineHopperValve - 1)

        m_intRecordSize = Utilities.SizeOf(m_structHK)


    End Sub

    Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean


        ' Keeping the display lets the conversion style row 5 later; until this runs, that styling
        ' is skipped.
        m_dsply = dg_display

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.ReadOnly = True


        dg_display.CellFormat(3, 1) = "{0:0.0}"
        dg_display.CellFormat(3, 3) = "{0:0.0}"

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4


        ' Six fixed rows plus 12 hopper rows cover up to 24 valves: (24 + 1) \ 2 = 12 left rows,
        ' ending at row 17.
        m_intTableTotalRows = 18

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If m_dsply IsNot Nothing Then
            With m_dsply.TheDataGrid
                .Rows(5).Cells(0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Rows(5).Cells(2).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                m_dsply.RowColor(5) = Color.MediumPurple
                .Rows(5).Cells(0).Style.ForeColor = Color.White
                .Rows(5).Cells(2).Style.ForeColor = Color.White
            End With
        End If

        dg_table(0, 0) = Language("m_structHK_FeedScaleBre.Line")
        dg_table(1, 0) = Language("m_structHK_FeedScaleBre.FS_Weight")
        dg_table(2, 0) = Language("m_structHK_FeedScaleBre.FS_State")

        dg_table(0, 2) = Language("m_structHK_FeedScaleBre.Silo")
        dg_table(1, 2) = Language("m_structHK_FeedScaleBre.Hopper_W")
        dg_table(2, 2) = Language("m_structHK_FeedScaleBre.LineHopper")

        dg_table(3, 0) = Language("FeedScaleBreHeader1")
        dg_table(4, 0) = Language("FeedScaleBreHeader2")

        dg_table(5, 0) = Language("PP_LineHopper")
        dg_table(5, 1) = "1 - 12"

        dg_table(5, 2) = Language("PP_LineHopper")
        dg_table(5, 3) = "13 - 24"

        ' Zero-based numbers are shown one-based, so ActiveLine 0 shows as 1, and 255 means no
        ' line. The sum is an Integer, so 254 shows as 255 without a Byte overflow.
        If m_structHK.ActiveLine = -1 Or m_structHK.ActiveLine = 255 Then
            dg_table(0, 1) = "- - -"
        Else
            dg_table(0, 1) = m_structHK.ActiveLine + 1
        End If
        dg_table(1, 1) = WeightToView(m_structHK.FeedScaleWeight)
        Dim St, Sec As String

        ' Each stage shows its number, or dashes for 255: primary 2 with secondary 255 reads "2 /
        ' - - -".
        If m_structHK.Stage_Primary = 255 Then
            St = "- - -"
        Else
            St = m_structHK.Stage_Primary
        End If

        If m_structHK.Stage_Secondary = 255 Then
            Sec = "- - -"
        Else
            Sec = m_structHK.Stage_Secondary
        End If

        dg_table(2, 1) = St & " / " & Sec

        If m_structHK.ActiveSiloAuger = -1 Or m_structHK.ActiveSiloAuger = 255 Then
            dg_table(0, 3) = "- - -"
        Else
            dg_table(0, 3) = m_structHK.ActiveSiloAuger + 1
        End If

        dg_table(1, 3) = WeightToView(m_structHK.InterHopperWeight)

        ' As the line and the silo auger: 255 means none, and valve 0 shows as 1.
        If m_structHK.ActiveLineHopperValveForFilling = 255 Then
            dg_table(2, 3) = "- - -"
        Else
            dg_table(2, 3) = m_structHK.ActiveLineHopperValveForFilling + 1
        End If

        ' A value of 255 means no hopper is in delivery, and the state and time cells are blanked.
        ' Otherwise + binds before &, so hopper 0 shows as "#:1". The state text comes from a key
        ' built from "FEED_DELIVERY" and the state.
        Select Case m_structHK.CurrLineHopperForDelivery
            Case 255
                dg_table(3, 1) = "- - -"
                dg_table(3, 2) = ""
                dg_table(3, 3) = ""
            Case Else
                dg_table(3, 1) = "#:" & m_structHK.CurrLineHopperForDelivery + 1

                dg_table(3, 2) = Language("FEED_DELIVERY" & m_structHK.CurrentDeliveryState)
                ' Column 3 holds a remaining time only in the three timed states and is blanked
                ' for the idle, waiting and disabled states. Any other state writes nothing there.
                Select Case m_structHK.CurrentDeliveryState
                    Case FEED_DELIVERY_STATE.FEED_ISIDLE,
                         FEED_DELIVERY_STATE.FEED_ISWAITING_FOR_PERMISSIVES,
                         FEED_DELIVERY_STATE.FEED_ISWAITING_FOR_STOP_1_PER_SILO,
                         FEED_DELIVERY_STATE.FEED_IS_DISABLED
                        dg_table(3, 3) = ""
                    Case FEED_DELIVERY_STATE.FEED_INTER_HOPPER_EMPTYING
                        dg_table(3, 3) = m_structHK.CurrentRemainingInterHopperEmptyingTime
                    Case FEED_DELIVERY_STATE.FEED_DELIVERY_LAST_BATCH_IS_RUNNING
                        dg_table(3, 3) = m_structHK.CurrLineHopperRemainingDeliveryLastBatchTimeInSec
                    Case FEED_DELIVERY_STATE.WAITING_FOR_FEED_INSERTING_FEED_GAP
                        dg_table(3, 3) = m_structHK.CurrLineHopperRemainingInsertingFeedGapTimeInSec
                    Case Else

                End Select

        End Select


        ' Row 4 repeats the layout of row 3, using the Next fields.
        Select Case m_structHK.NextLineHopperForDelivery
            Case 255
                dg_table(4, 1) = "- - -"
                dg_table(4, 2) = ""
                dg_table(4, 3) = ""
            Case Else
                dg_table(4, 1) = "#:" & m_structHK.NextLineHopperForDelivery + 1
                dg_table(4, 2) = Language("FEED_DELIVERY" & m_structHK.NextDelivery_State)
                Select Case m_structHK.NextDelivery_State
                    Case FEED_DELIVERY_STATE.FEED_ISIDLE,
                         FEED_DELIVERY_STATE.FEED_ISWAITING_FOR_PERMISSIVES,
                         FEED_DELIVERY_STATE.FEED_ISWAITING_FOR_STOP_1_PER_SILO,
                         FEED_DELIVERY_STATE.FEED_IS_DISABLED

                        dg_table(4, 3) = ""
                    Case FEED_DELIVERY_STATE.FEED_INTER_HOPPER_EMPTYING
                        dg_table(4, 3) = m_structHK.NextLRemainingInterHopperEmptyingTime
                    Case FEED_DELIVERY_STATE.FEED_DELIVERY_LAST_BATCH_IS_RUNNING
                        dg_table(4, 3) = m_structHK.NextLineHopperRemainingDeliveryLastBatchTimeInSec
                    Case FEED_DELIVERY_STATE.WAITING_FOR_FEED_INSERTING_FEED_GAP
                        dg_table(4, 3) = m_structHK.NextLineHopperRemainingInsertingFeedGapTimeInSec
                    Case Else

                End Select

        End Select

        ' "\" is whole-number division, so with 24 valves T runs from 0 to 11 and fills hoppers
        ' 1 to 12 in columns 0-1; an odd count puts the extra hopper on the left (5 valves: 1 to 3).
        Dim intLeftHoppers As Integer = (m_intTotalLineHopperValve + 1) \ 2
        For T As Double = 0 To intLeftHoppers - 1
            dg_table(6 + T, 0) = Language("PP_LineHopper") & " " & T + 1
            ' The array holds one weight per valve, so the highest index the two loops read,
            ' intLeftHoppers + total \ 2 - 1, equals total - 1. With 5 valves that is 3 + 2 - 1 =
            ' 4.
            dg_table(6 + T, 1) = WeightToView(m_structHK.LineHoppersWeights(T))
        Next

        ' The right half starts after the left one. With 24 valves that gives labels 13 to 24 and
        ' weight indexes 12 to 23.
        For T As Double = 0 To m_intTotalLineHopperValve \ 2 - 1
            dg_table(6 + T, 2) = Language("PP_LineHopper") & " " & intLeftHoppers + 1 + T
            dg_table(6 + T, 3) = WeightToView(m_structHK.LineHoppersWeights(intLeftHoppers + T))
        Next


    End Sub

End Class
