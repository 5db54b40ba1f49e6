' Builds a read-only grid of 12 rows by 5 columns that shows, for each curtain, its setup value,
' its hot-key position, its current main-screen position and a fourth hot-key value.
' InitializeTable picks the source objects out of the related-object list by runtime type name.
' ReadData sends the hot-key flag and then reads every source in a fixed order, and CopyData
' forwards a copy direction to each source. ConvertDataFromStructureToDataTable first works out
' which curtains have a relay or analog output assigned, then fills the rows. UpdateStruct and
' ValueValidation are empty, so nothing typed into the grid is written back.
Imports SolnoLio
Imports DalnoMex
Imports System.ComponentModel

Public Class HK_Curtain_Position

    Inherits cTable

    Private m_objRelayLayout As RelayLayout
    Private m_objHotKeyFlag As HotKeyFlag
    Private m_objHotKeys As HotKeys
    Private m_objMainScreen As MainScreen
    ''' <summary>
    ''' Holds one flag per curtain (index 0 is curtain 1, index 11 is curtain 12), set when any
    ''' relay or analog output is assigned to that curtain's open function; it is rebuilt on every
    ''' conversion.
    ''' </summary>
    Private m_objCurtainRelays(11) As Boolean
    Private m_objSetCurtain As Sys_CurtainSetup
    Private m_objSetCurtainLevel As Sys_CurtainLevel
    Private m_objAnalogOutput As AnalogOutput

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Matching uses the exact type name, so an object whose type name is not listed leaves its
        ' field Nothing, and a later object of the same type replaces an earlier one.
        For lngCtr As Integer = 0 To _RelatedObjects.Count - 1

            Select Case _RelatedObjects.Item(lngCtr).GetType.Name

                Case "RelayLayout"
                    m_objRelayLayout = _RelatedObjects.Item(lngCtr)

                Case "HotKeyFlag"
                    m_objHotKeyFlag = _RelatedObjects.Item(lngCtr)

                Case "HotKeys"
                    m_objHotKeys = _RelatedObjects.Item(lngCtr)

                Case "MainScreen"
                    m_objMainScreen = _RelatedObjects.Item(lngCtr)

                Case "Sys_CurtainSetup"
                    m_objSetCurtain = _RelatedObjects.Item(lngCtr)

                Case "Sys_CurtainLevel"
                    m_objSetCurtainLevel = _RelatedObjects.Item(lngCtr)

                Case "AnalogOutput"
                    m_objAnalogOutput = _RelatedObjects.Item(lngCtr)


            End Select

        Next

    End Sub
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean

        m_intControllerID = Primery
        curr_secondery = Secondery

        ' The flag object gets flag 1 and is read, copied to its grid and transmitted with offset
        ' 0 before any other source is read; a failed read or transmit returns False and the
        ' remaining reads are skipped.
        m_objHotKeyFlag.flag = 1
        If m_objHotKeyFlag.ReadData(Primery, Secondery, offset) = False Then Return False
        m_objHotKeyFlag.CopyData(DataDirection.FromStructureToGrid)
        If m_objHotKeyFlag.TransmitData(Primery, Secondery, 0) = False Then Return False

        ' The remaining sources are read in this order, and the first False stops the chain; the
        ' overall result is whatever the main-screen read returns.
        If m_objHotKeys.ReadData(Primery, Secondery, offset) = False Then Return False
        If m_objRelayLayout.ReadData(Primery, Secondery, offset) = False Then Return False
        If m_objSetCurtain.ReadData(Primery, Secondery, offset) = False Then Return False
        If m_objAnalogOutput.ReadData(Primery, Secondery, offset) = False Then Return False
        If m_objSetCurtainLevel.ReadData(Primery, Secondery, offset) = False Then Return False
        Return m_objMainScreen.ReadData(Primery, Secondery, offset)

    End Function
    ''' <summary>
    ''' HotKeyFlag is not forwarded here, because ReadData already copies it to its grid itself.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        m_objHotKeys.CopyData(data_direction)
        m_objMainScreen.CopyData(data_direction)
        m_objRelayLayout.CopyData(data_direction)
        m_objSetCurtain.CopyData(data_direction)
        m_objAnalogOutput.CopyData(data_direction)
        m_objSetCurtainLevel.CopyData(data_direction)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' Column 0 holds the row labels and has a blank header; header keys Pos12 to Pos15 follow
        ' the row-label keys Pos0 to Pos11 used in the conversion.
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(4) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PPE_HK_Curtain_Pos12")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("PPE_HK_Curtain_Pos13")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language.Item("PPE_HK_Curtain_Pos14")
        dg_display.TheDataGrid.Columns(4).HeaderText = Language.Item("PPE_HK_Curtain_Pos15")

        dg_display.TheDataGrid.ColumnHeadersHeight = 27


        Return True
    End Function
    ''' <summary>
    ''' The 12 rows match the 12 curtain flags, and the 5 columns are the label plus the four value
    ''' columns filled in the conversion.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intTableTotalRows = 12

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim cnt As Integer

        ' The curtain setup receives the language collection before its indexer is read for column
        ' 1.
        m_objSetCurtain.LangCollection = Language

        ' Flags are cleared on each pass so that a curtain whose relay was removed since the last
        ' conversion is no longer marked.
        For cnt = 0 To 11
            m_objCurtainRelays(cnt) = False
        Next

        ' Relay layout entries 1 through 40 are cast to Relays; CurtainOpenN sets flag N-1, and
        ' every other relay value is ignored.
        For cnt = 1 To 40
            Select Case CType(m_objRelayLayout(cnt), Relays)
                Case Relays.CurtainOpen1
                    m_objCurtainRelays(0) = True
                Case Relays.CurtainOpen2
                    m_objCurtainRelays(1) = True
                Case Relays.CurtainOpen3
                    m_objCurtainRelays(2) = True
                Case Relays.CurtainOpen4
                    m_objCurtainRelays(3) = True
                Case Relays.CurtainOpen5
                    m_objCurtainRelays(4) = True
                Case Relays.CurtainOpen6
                    m_objCurtainRelays(5) = True
                Case Relays.CurtainOpen7
                    m_objCurtainRelays(6) = True
                Case Relays.CurtainOpen8
                    m_objCurtainRelays(7) = True
                Case Relays.CurtainOpen9
                    m_objCurtainRelays(8) = True
                Case Relays.CurtainOpen10
                    m_objCurtainRelays(9) = True
                Case Relays.CurtainOpen11
                    m_objCurtainRelays(10) = True
                Case Relays.CurtainOpen12
                    m_objCurtainRelays(11) = True
            End Select
        Next


        ' Analog outputs 1 through 8 can also mark a curtain: a value from CurtainOpen1 to
        ' CurtainOpen12 sets the flag at that value minus CurtainOpen1, so CurtainOpen1 + 4 marks
        ' index 4, which is curtain 5.
        For cnt = 1 To 8

            If m_objAnalogOutput(cnt) >= AnalogOutputType.CurtainOpen1 AndAlso _
                        m_objAnalogOutput(cnt) <= AnalogOutputType.CurtainOpen12 Then
                m_objCurtainRelays(m_objAnalogOutput(cnt) - AnalogOutputType.CurtainOpen1) = True


            End If

        Next

        ' Labels come from the keys PPE_HK_Curtain_Pos0 to Pos11; the loop bound relies on
        ' SetRowsAndColsNum having set the row count to 12.
        For cnt = 0 To m_intTableTotalRows - 1
            dg_table.Item(cnt, 0, -1) = Language.Item("PPE_HK_Curtain_Pos" & cnt)
        Next

        For cnt = 0 To 11

            If m_objCurtainRelays(cnt) = True Then
                ' The setup indexer is read at cnt + 1, so row 0 shows setup entry 1.
                dg_table.Item(cnt, 1, -1) = m_objSetCurtain(cnt + 1)
                ' A position of 0 or less shows the Close text and 100 or more shows the Open
                ' text; anything in between is formatted with no decimals, so 45 shows as "45".
                If m_objHotKeys.hot_keys.Curtain(cnt, 0) <= 0 Then
                    dg_table.Item(cnt, 2, -1) = Language.Item("PPE_HK_Curtain_Pos_Close")
                ElseIf m_objHotKeys.hot_keys.Curtain(cnt, 0) >= 100 Then
                    dg_table.Item(cnt, 2, -1) = Language.Item("PPE_HK_Curtain_Pos_Open")
                Else
                    dg_table.Item(cnt, 2, -1) = String.Format("{0:0}", m_objHotKeys.hot_keys.Curtain(cnt, 0))

                End If
                ' Column 3 applies the same Close/Open thresholds to the main screen's current
                ' curtain value.
                If m_objMainScreen.k.Curtains(cnt) <= 0 Then
                    dg_table.Item(cnt, 3, -1) = Language.Item("PPE_HK_Curtain_Pos_Close")
                ElseIf m_objMainScreen.k.Curtains(cnt) >= 100 Then
                    dg_table.Item(cnt, 3, -1) = Language.Item("PPE_HK_Curtain_Pos_Open")
                Else
                    dg_table.Item(cnt, 3, -1) = String.Format("{0:0}", m_objMainScreen.k.Curtains(cnt))
                End If

                ' When StagesForCalibration is 99, column 4 shows "--" in place of the hot key's
                ' second Curtain entry.
                If m_objSetCurtainLevel.StagesForCalibration = 99 Then
                    dg_table.Item(cnt, 4, -1) = "--"

                Else
                    dg_table.Item(cnt, 4, -1) = m_objHotKeys.hot_keys.Curtain(cnt, 1)
                End If

            Else
                ' A curtain with no assigned relay or analog output shows dashes in all four value
                ' columns.
                dg_table.Item(cnt, 1, -1) = "----"
                dg_table.Item(cnt, 2, -1) = "----"
                dg_table.Item(cnt, 3, -1) = "----"
                dg_table.Item(cnt, 4, -1) = "--"

            End If

        Next


    End Sub
    ''' <summary>
    ''' Empty, so edits are never written back to the sources; the grid is also set read-only in
    ''' PrepareGridForDisplay.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub


End Class
