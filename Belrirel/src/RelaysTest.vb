Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

''' <summary>
''' Composite screen table with no grid data of its own. It reads, copies and labels through the
''' SwitchCards, MainScreen and RelayLayout objects handed to InitializeTable.
''' </summary>
Public Class RelaysTest
    Inherits cTable
    Private m_objSwitches As SwitchCards
    Private m_objMainScreen As MainScreen
    Private m_objRelay_layout As RelayLayout
    '---------------------------------------
    ''' <summary>
    ''' Get the type of a specific switch card
    ''' </summary>
    ''' <param name="index">Card number</param>
    ''' <returns>The <see cref="RelayCardType"/> of the card</returns>
    Default Public ReadOnly Property SwitchCardType(ByVal index As Integer) As DalnoMex.RelayCardType
        Get
            ' This is the default property, so indexing this object with n gives the type of card
            ' n.
            Return m_objSwitches(index)
        End Get
    End Property
    '---------------------------------------
    ''' <summary>
    ''' Returns the lables of the relays.
    ''' </summary>
    ''' <param name="index">Relay number</param>
    ''' <returns>A string containing the label</returns>
    Public ReadOnly Property RelayName(ByVal index As Integer) As String
        Get
            ' A NONE slot gets an empty label without a language lookup. Any other value builds
            ' the key from the "PPE_Relay_Test" prefix followed by the layout value as text.
            If m_objRelay_layout(index) = Relays.NONE Then
                Return ""
            Else
                Return Language.Item("PPE_Relay_Test" & m_objRelay_layout(index)).ToString
            End If
        End Get
    End Property
    '---------------------------------------
    ''' <summary>
    ''' Returns the image of a relay according to the card type and the relay status
    ''' </summary>
    ''' <param name="index">Relay number</param>
    ''' <param name="card_num">Card number</param>
    Public ReadOnly Property RelayImage(ByVal index As Integer, ByVal card_num As Integer) As Integer
        Get
            ' 0=null, 1=cut_red, 2=cut_blue, 3=red_blue
            Dim blue As RelayStatus
            Dim red As RelayStatus
            Dim card_type As RelayCardType

            ' The card type decides which image each status maps to. CARD_3 shows AUTO as 1 and
            ' CLOSE as 2, CARD_2 and CARD_4 swap these to 2 and 1, and CARD_1 is always 0.
            card_type = CType(m_objSwitches(card_num), RelayCardType)
            ' Card types not listed here match no case and return the default 0. So does a
            ' negative index on CARD_5, because VB Mod keeps the sign.
            Select Case card_type

                Case RelayCardType.CARD_1
                    Return 0

                Case RelayCardType.CARD_3
                    ' Status comes from the main screen outputs for the controller last passed to
                    ' ReadData, so ReadData must run first.
                    blue = CType(m_objMainScreen.Output(index, CType(m_intControllerID, Byte)), RelayStatus)
                    Select Case blue
                        Case RelayStatus.AUTO
                            Return 1
                        Case RelayStatus.MANUAL_CLOSE, RelayStatus.MANUAL_OPEN
                            Return 3
                        Case RelayStatus.CLOSE
                            Return 2
                        Case Else
                            Return 0
                    End Select

                Case RelayCardType.CARD_2, RelayCardType.CARD_4
                    red = CType(m_objMainScreen.Output(index, CType(m_intControllerID, Byte)), RelayStatus)
                    Select Case red
                        Case RelayStatus.AUTO
                            Return 2
                        Case RelayStatus.MANUAL_CLOSE, RelayStatus.MANUAL_OPEN
                            Return 3
                        Case RelayStatus.CLOSE
                            Return 1
                        Case Else
                            Return 0
                    End Select

                Case RelayCardType.CARD_5
                    ' On CARD_5 the relays repeat in groups of five. Positions 1 and 3 never show
                    ' 2, positions 2 and 4 show only 0 or 2, and position 0 uses the full mapping.
                    ' Example: relay 7 gives 7 Mod 5 = 2, so it is 2 unless the status is NOT_USED
                    ' or ERROR_STATE.
                    Select Case index Mod 5

                        Case 1, 3
                            blue = CType(m_objMainScreen.Output(index, CType(m_intControllerID, Byte)), RelayStatus)
                            Select Case blue
                                Case RelayStatus.MANUAL_CLOSE, RelayStatus.MANUAL_OPEN
                                    Return 3
                                Case RelayStatus.CLOSE, RelayStatus.AUTO
                                    Return 1
                                Case Else
                                    Return 0
                            End Select

                        Case 2, 4
                            red = CType(m_objMainScreen.Output(index, CType(m_intControllerID, Byte)), RelayStatus)
                            Select Case red
                                Case RelayStatus.NOT_USED, RelayStatus.ERROR_STATE
                                    Return 0
                                Case Else
                                    Return 2
                            End Select

                        Case 0
                            blue = CType(m_objMainScreen.Output(index, CType(m_intControllerID, Byte)), RelayStatus)
                            Select Case blue
                                Case RelayStatus.MANUAL_CLOSE, RelayStatus.MANUAL_OPEN
                                    Return 3
                                Case RelayStatus.CLOSE
                                    Return 2
                                Case RelayStatus.AUTO
                                    Return 1
                                Case Else
                                    Return 0
                            End Select
                    End Select
            End Select

        End Get
    End Property

    '---------------------------------------------
    ''' <summary>
    ''' Returns 1 when the relay light is on according to its status, otherwise 0
    ''' </summary>
    ''' <param name="index">Relay number</param>
    Public ReadOnly Property RelayLight(ByVal index As Integer) As Byte
        Get
            ' Subtracting 1 on both sides leaves the match unchanged. The light is 1 only for AUTO
            ' and MANUAL_CLOSE, and 0 for every other status.
            Select Case CType(m_objMainScreen.Output(index, CType(m_intControllerID, Byte)), RelayStatus) - 1
                Case RelayStatus.AUTO - 1, RelayStatus.MANUAL_CLOSE - 1
                    Return 1
                Case Else
                    Return 0
            End Select
        End Get
    End Property
    '-----------------------------------------------
    ''' <summary>
    ''' Show the labels of specific relay
    ''' </summary>
    ''' <param name="relay_num">The relay number</param>
    ''' <param name="card_num">The number of the card that the relay number belong to.</param>
    ''' <value>True/False</value>
    Public ReadOnly Property ShowRelayLabels(ByVal relay_num As Integer, ByVal card_num As Integer) As Boolean
        Get

            ' Only CARD_5 cards show per-relay labels. The Mod 5 cases cover every non-negative
            ' relay number, so only a negative one returns False here.
            Select Case Me.SwitchCardType(card_num)
                Case RelayCardType.CARD_5
                    Select Case relay_num Mod 5
                        Case 0, 1, 2, 3, 4
                            Return True
                    End Select
            End Select
            Return False

        End Get
    End Property
    '----------------------------------------
    ''' <summary>
    ''' Returns the upper part of the upper label
    ''' </summary>
    ''' <param name="relay_num">The relay number</param>
    Public ReadOnly Property RelayUpperLabel(ByVal relay_num As Integer) As String
        Get
            ' Relays cycle in fives: positions 1 and 3 read "Manual", 2 and 4 read "Close", and
            ' multiples of five give -1 and stay blank. Example: relay 8 gives 8 Mod 5 - 1 = 2, so
            ' "Manual".
            Select Case (relay_num Mod 5) - 1
                Case 0, 2
                    Return "Manual"
                Case 1, 3
                    Return "Close"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    '----------------------------------------
    ''' <summary>
    ''' Returns the label below the relay label
    ''' </summary>
    ''' <param name="relay_num">The relay number</param>
    Public ReadOnly Property RelayLowerLabel(ByVal relay_num As Integer) As String
        Get
            ' Same five-relay cycle as RelayUpperLabel, pairing "Auto" with "Manual" and "Open"
            ' with "Close". Example: relay 7 gives 1, so "Open".
            Select Case (relay_num Mod 5) - 1
                Case 0, 2
                    Return "Auto"
                Case 1, 3
                    Return "Open"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    '----------------------------------------
    ''' <summary>
    ''' Returns the specific card label upper part.
    ''' </summary>
    ''' <param name="card_num">The card number</param>
    Public ReadOnly Property CardLabelUpper(ByVal card_num As Integer) As String
        Get
            ' CARD_2 and CARD_4 order their states Off, On, Auto from the top, while CARD_3 and
            ' CARD_5 order them On, Off, Auto. Every other type gets an empty label here.
            Select Case Me.SwitchCardType(card_num) - 1
                Case RelayCardType.CARD_2 - 1, RelayCardType.CARD_4 - 1
                    Return "Off"
                Case RelayCardType.CARD_3 - 1, RelayCardType.CARD_5 - 1
                    Return "On"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    '----------------------------------------
    ''' <summary>
    ''' Returns the specific card label middle part.
    ''' </summary>
    ''' <param name="card_num">The card number</param>
    Public ReadOnly Property CardLabelMiddle(ByVal card_num As Integer) As String
        Get
            Select Case Me.SwitchCardType(card_num) - 1
                Case RelayCardType.CARD_2 - 1, RelayCardType.CARD_4 - 1
                    Return "On"
                Case RelayCardType.CARD_3 - 1, RelayCardType.CARD_5 - 1
                    Return "Off"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    '----------------------------------------
    ''' <summary>
    ''' Returns the specific card lower label part.
    ''' </summary>
    ''' <param name="card_num">The card number</param>
    Public ReadOnly Property CardLabelLower(ByVal card_num As Integer) As String
        Get
            ' Unlike the upper and middle parts, every card type except CARD_1 gets "Auto",
            ' including types that have no upper or middle label.
            Select Case Me.SwitchCardType(card_num)
                Case RelayCardType.CARD_1
                    Return ""
                Case Else
                    Return "Auto"
            End Select
        End Get
    End Property
    '-----------------------------------------------------
    ''' <summary>
    ''' Get a reference to the SwitchCards object
    ''' </summary>
    Public ReadOnly Property GetSwitches() As SwitchCards
        Get
            Return m_objSwitches
        End Get
    End Property
    '----------------------------------------------------------
    Public ReadOnly Property GetRelayLayout() As RelayLayout
        Get
            Return m_objRelay_layout
        End Get
    End Property
    '-----------------------------------------------------
    ''' <summary>
    ''' Initializes basic definitions for this table. Supports polymorphism.
    ''' </summary>
    ''' <param name="TablePreferncesSet"></param>
    ''' <param name="RelatedObjects"></param>
    Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        For i = 0 To _RelatedObjects.Count - 1
            ' Objects are matched by their exact runtime type name, so a derived type is ignored,
            ' and with duplicates the last one wins. A type never supplied leaves its field
            ' Nothing, and ReadData or CopyData then throws on it.
            Select Case _RelatedObjects.Item(i).GetType.Name

                Case "SwitchCards"
                    m_objSwitches = _RelatedObjects.Item(i)

                Case "MainScreen"
                    m_objMainScreen = _RelatedObjects.Item(i)

                Case "RelayLayout"
                    m_objRelay_layout = _RelatedObjects.Item(i)

            End Select
        Next

    End Sub
    '------------------------------------------------
    Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean

        ' Stored before any read so that RelayImage and RelayLight query the outputs of this
        ' controller.
        m_intControllerID = Primery
        curr_secondery = Secondery

        ' Reads stop at the first failure, so a False result can leave the switch cards and layout
        ' holding data from an earlier read.
        If m_objMainScreen.ReadData(Primery, Secondery, offset) = False Then
            Return False
        End If

        If m_objSwitches.ReadData(Primery, Secondery, offset) = False Then
            Return False
        End If

        If CType(m_objRelay_layout, cTable).ReadData(Primery, Secondery, offset) = False Then
            Return False
        End If

        Return True
    End Function

    Sub SetRelayLabels(ByVal relay_num As Integer, ByVal card_num As Integer, ByRef Lowerlbl As Label, ByRef Upperlbl As Label)
        ' Both labels share the same visibility, and their text is set even when they are hidden.
        Upperlbl.Visible = ShowRelayLabels(relay_num, card_num)
        Lowerlbl.Visible = ShowRelayLabels(relay_num, card_num)
        Upperlbl.Text = RelayUpperLabel(relay_num)
        Lowerlbl.Text = RelayLowerLabel(relay_num)
    End Sub

    ''' <summary>
    ''' Results come back through the ByRef strings rather than being applied to controls.
    ''' </summary>
    Sub SetCardLabels(ByVal card_num As Integer, ByRef Upperlbl As String, ByRef MiddleLabel As String, ByRef Lowerlbl As String)
        Upperlbl = CardLabelUpper(card_num)
        MiddleLabel = CardLabelMiddle(card_num)
        Lowerlbl = CardLabelLower(card_num)
    End Sub

    ''' <summary>
    ''' This overload only records the controller addresses and returns True without reading; the
    ''' reads go through the three-argument overload.
    ''' </summary>
    Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal bytes_to_read As UShort, ByVal offset As UShort) As Boolean
        ' Doesn't need here.
        ' We enter here from the abstract class
        m_intControllerID = Primery
        curr_secondery = Secondery
        Return True
    End Function

    Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Each related object converts its own data; this table adds nothing of its own.
        m_objSwitches.CopyData(data_direction)
        m_objRelay_layout.CopyData(data_direction)
        m_objMainScreen.CopyData(data_direction)
    End Sub

    Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' This function is a place holder.
        ' Since I am implementing the abstract class "cTable", I must implement
        ' the "PrepareGridForDisplay" function, but doesn't need it.
        Return True
    End Function

    Overrides Sub SetRowsAndColsNum()
        ' This function is a place holder.
        ' Since I am implementing the abstract class "cTable", I must implement
        ' the "SetRowsAndColsNum" function, but doesn't need it.
    End Sub

    Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' This function is a place holder.
        ' Since I am implementing the abstract class "cTable", I must implement
        ' the "ConvertDataFromStructureToDataTable" function, but doesn't need it. 
    End Sub

    Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' This function is a place holder.
        ' Since I am implementing the abstract class "cTable", I must implement
        ' the "UpdateStruct" function, but doesn't need it. 
    End Sub

    Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' This function is a place holder.
        ' Since I am implementing the abstract class "cTable", I must implement
        ' the "ValueValidation" function, but doesn't need it. 
    End Sub

End Class
