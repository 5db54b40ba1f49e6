Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

''' <summary>
''' Represents the table for RelaysTest parameters
''' </summary>
''' <remarks></remarks>
Public Class RelaysTest
    Inherits cPlatinumTable


#Region "Variables"
    ''' <summary>
    ''' object holds the information of the relay cards
    ''' </summary>
    ''' <remarks></remarks>
    Private _SwitchCards As SwitchCards
    ''' <summary>
    ''' object holds the information of the main screen
    ''' </summary>
    ''' <remarks></remarks>
    Private _MainScreen As MainScreen
    ''' <summary>
    ''' object holds the information of the relay layout
    ''' </summary>
    ''' <remarks></remarks>
    Private _RelayLayout As RelayLayout

    ''' <summary>
    ''' object holds the information of the normes
    ''' </summary>
    ''' <remarks></remarks>
    Private _Sys_RelayLayout As Sys_RelayLayout

    ''' <summary>
    ''' Shoiw relays Test table or not
    ''' </summary>
    ''' <remarks></remarks>
    Private show_table As Boolean = True
#End Region

#Region "Properties"
    ''' <summary>
    ''' Return the NC status of given relay
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property IsNormallyClosed(ByVal index As Integer) As Boolean
        Get
            ' A relay counts as normally closed when its index appears among the GetNumOfRelays
            ' entries of Sys_RelayLayout. This is a linear scan, and False is returned when there
            ' is no match.
            Dim num_of_relays As Integer

            num_of_relays = _Sys_RelayLayout.GetNumOfRelays

            For i As Integer = 0 To num_of_relays - 1
                If index = _Sys_RelayLayout(i) Then
                    Return True
                End If
            Next

            Return False
        End Get

    End Property

    ''' <summary>
    ''' returns The switch card type of the required switch card
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SwitchCardType(ByVal index As Integer) As RelayCardType
        Get
            ' The card index goes straight to the SwitchCards indexer; there is no range check
            ' here.
            Return _SwitchCards(index)
        End Get

    End Property
    ''' <summary>
    ''' Return the name of the required relay
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RelayName(ByVal index As Integer) As String
        Get
            ' Relays assigned NONE get a blank name instead of a language lookup.
            If _RelayLayout(index) = Relays.NONE Then
                Return ""
            Else
                Return GetRelayLanguageString(_RelayLayout(index))
            End If
        End Get
    End Property

    ''' <summary>
    ''' Calculate the image which should be represent the state of the relay
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RelayImage(ByVal index As Integer, ByVal card_num As Integer) As Integer
        Get
            Dim relay_image As Integer


            ' Image 0 means none or unknown, and 3 means a manual state. On OFF_ON cards ON_ draws
            ' 1 and OFF draws 2, while ON_OFF cards swap them, so the same status draws opposite
            ' images depending on card polarity.
            Select Case _SwitchCards(card_num)
                Case RelayCardType.NONE
                    relay_image = 0
                Case RelayCardType.OFF_ON_auto, RelayCardType.OFF_ON
                    Select Case _MainScreen.Output(index)
                        Case DalnoMex.RelayStatus.ON_
                            relay_image = 1
                        Case DalnoMex.RelayStatus.ON_Manual, DalnoMex.RelayStatus.Manual
                            relay_image = 3
                        Case DalnoMex.RelayStatus.OFF
                            relay_image = 2
                        Case Else
                            relay_image = 0
                    End Select
                Case RelayCardType.ON_OFF_auto, RelayCardType.ON_OFF
                    Select Case _MainScreen.Output(index)
                        Case DalnoMex.RelayStatus.ON_
                            relay_image = 2
                        Case DalnoMex.RelayStatus.ON_Manual, DalnoMex.RelayStatus.Manual
                            relay_image = 3
                        Case DalnoMex.RelayStatus.OFF
                            relay_image = 1
                        Case Else
                            relay_image = 0
                    End Select
                Case RelayCardType.OPEN_CLOSE
                    ' On OPEN_CLOSE cards the relays come in groups of five, and the position is
                    ' the relay index Mod 5 (relay index 7 is position 2). The relay index is
                    ' used, not card_num.
                    Select Case index Mod 5
                        Case 0, 2 'open close 1
                            Select Case _MainScreen.Output(index)
                                Case DalnoMex.RelayStatus.OFF, DalnoMex.RelayStatus.ON_Manual
                                    relay_image = 3
                                Case DalnoMex.RelayStatus.ON_, DalnoMex.RelayStatus.Manual
                                    relay_image = 1
                                Case Else
                                    relay_image = 0
                            End Select
                        Case 1, 3
                            Select Case _MainScreen.Output(index)
                                ' Positions 1 and 3 draw image 2 in every state except the two
                                ' over-current states.
                                Case DalnoMex.RelayStatus.OVER_CURRENT, DalnoMex.RelayStatus.Manual_OVER_CURRENT
                                    relay_image = 0
                                Case Else
                                    relay_image = 2
                            End Select
                        Case 4
                            Select Case _MainScreen.Output(index)
                                Case DalnoMex.RelayStatus.OFF, DalnoMex.RelayStatus.ON_Manual
                                    relay_image = 3
                                Case DalnoMex.RelayStatus.On_OVER_CURRENT
                                    relay_image = 2
                                Case DalnoMex.RelayStatus.ON_
                                    relay_image = 1
                                Case Else
                                    relay_image = 0
                            End Select
                    End Select

            End Select

            Return relay_image
        End Get
    End Property

    ''' <summary>
    ''' Calculate if the state for the given relay is on or off in order to operate the light on it
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RelayLight(ByVal index As Integer) As Byte
        Get
            ' The light is 1 only for Manual, Manual_OVER_CURRENT and ON_Manual; all automatic
            ' states give 0.
            Select Case _MainScreen.Output(index)
                Case DalnoMex.RelayStatus.Manual
                    RelayLight = 1
                Case DalnoMex.RelayStatus.Manual_OVER_CURRENT, DalnoMex.RelayStatus.ON_Manual
                    RelayLight = 1
                Case Else
                    RelayLight = 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Return if the given relay card has its own lables (open close -does not have it own label set)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ShowRelayLabels(ByVal relay_num As Integer, ByVal card_num As Integer) As Boolean
        Get
            Dim switch_card_type As RelayCardType

            switch_card_type = SwitchCardType(card_num)

            ' For a non-negative relay_num, Mod 5 is always 0 to 4, so OPEN_CLOSE cards return
            ' True. VB Mod keeps the sign, so only a negative relay_num reaches Case Else. Every
            ' other card type returns False.
            If switch_card_type = RelayCardType.OPEN_CLOSE Then
                Select Case relay_num Mod 5
                    Case 0, 1, 2, 3, 4
                        Return True
                    Case Else
                        Return False
                End Select
            End If

            Return False

        End Get
    End Property

    ''' <summary>
    ''' Returns the relay name for the upper label
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RelayUpperLabel(ByVal relay_num As Integer) As String
        Get
            ' Positions 1 and 3 carry Manual/Auto, 2 and 4 carry Close/Open, and 0 is blank. Keep
            ' this in step with RelayLowerLabel.
            Select Case relay_num Mod 5
                Case 1, 3
                    Return "Manual"
                Case 2, 4
                    Return "Close"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Returns the relay name for the lower label
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RelayLowerLabel(ByVal relay_num As Integer) As String
        Get
            Select Case relay_num Mod 5
                Case 1, 3
                    Return "Auto"
                Case 2, 4
                    Return "Open"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Returns the relay card upper label
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CardLabelUpper(ByVal card_num As Integer) As String
        Get
            ' Plain OFF_ON/ON_OFF cards read Off over On, while the auto variants read On over
            ' Off. OPEN_CLOSE and NONE get blanks here.
            Select Case SwitchCardType(card_num)
                Case RelayCardType.OFF_ON, RelayCardType.ON_OFF
                    Return "Off"
                Case RelayCardType.ON_OFF_auto, RelayCardType.OFF_ON_auto
                    Return "On"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Returns the relay card middle label
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CardLabelMiddle(ByVal card_num As Integer) As String
        Get
            Select Case SwitchCardType(card_num)
                Case RelayCardType.OFF_ON, RelayCardType.ON_OFF
                    Return "On"
                Case RelayCardType.ON_OFF_auto, RelayCardType.OFF_ON_auto
                    Return "Off"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Returns the relay card lower layout
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CardLabelLower(ByVal card_num As Integer) As String
        Get
            ' Every card type except NONE, OPEN_CLOSE included, shows Auto at the bottom.
            Select Case SwitchCardType(card_num)
                Case RelayCardType.NONE
                    Return ""
                Case Else
                    Return "Auto"
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Return switch cards table
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetSwitches() As SwitchCards
        Get
            Return _SwitchCards
        End Get
    End Property

    ''' <summary>
    ''' Return relay layout table
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetRelayLayout() As RelayLayout
        Get
            Return _RelayLayout
        End Get
    End Property

    ''' <summary>
    ''' return if the table should be displayed to user
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ShowTable() As Boolean
        Get
            Return show_table
        End Get
    End Property

    ''' <summary>
    ''' The state of each relay as the main screen gives its outputs, relay 1 first (output 0 is
    ''' no relay).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property RelaysData() As RelayStatus()
        Get
            Dim outputs() As RelayStatus = _MainScreen.Outputs
            Dim relays(outputs.Length - 2) As RelayStatus
            Array.Copy(outputs, 1, relays, 0, relays.Length)
            Return relays
        End Get
    End Property

#End Region

#Region "Sub / Function"
    ''' <summary>
    ''' init class parameters according to given parameters from command class  
    ''' </summary>
    ''' <param name="TablePreferncesSet">A type that holds the table parameters</param>
    ''' <param name="RelatedObjects">A list of relevant tables that is used by this table 
    ''' Relevant only if it requires addaptation</param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' Runs after the base call, which must leave _RelatedObjects filled.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        For i As Integer = 0 To _RelatedObjects.Count - 1
            ' Tables are matched by runtime type name, so renaming one of these classes leaves its
            ' field Nothing. A later object of the same type replaces an earlier one. ReadData and
            ' CopyData dereference all four without a check, so all four are expected.
            Select Case _RelatedObjects(i).GetType.Name
                Case "SwitchCards"
                    _SwitchCards = _RelatedObjects(i)
                Case "MainScreen"
                    _MainScreen = _RelatedObjects(i)
                Case "RelayLayout"
                    _RelayLayout = _RelatedObjects(i)
                Case "Sys_RelayLayout"
                    _Sys_RelayLayout = _RelatedObjects(i)
            End Select

        Next
    End Sub
    ''' <summary>
    ''' Make Refresh on related Tables
    ''' Returns true if all tables were read
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ReadRelatedTables() As Boolean
        ' The base result is reported to the caller.
        Return MyBase.ReadRelatedTables(True)
    End Function
    ''' <summary>
    ''' Reads data from related table
    ''' </summary>
    ''' <param name="Primery">'Primery/sub system number</param>
    ''' <param name="Secondery">Secondery/Unit number in the system</param>
    ''' <param name="offset">Index of the table row to read(Not used)</param>
    ''' <returns>true on success; False on failure</returns>
    ''' <remarks></remarks>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        'Per row text
        If show_table = False Then
            ' With show_table False, nothing is read and success is reported.
            Return True
        End If

        ' Controller and unit ids are stored before the related reads.
        m_intControllerID = Primery
        curr_secondery = Secondery

        ' Reads stop at the first failure. Tables read before it keep their new data, and later
        ' ones keep their previous data.
        If _MainScreen.ReadData(Primery, Secondery, offset) = False Then
            Return False
        End If

        If _SwitchCards.ReadData(Primery, Secondery, offset) = False Then
            Return False
        End If

        If _RelayLayout.ReadData(Primery, Secondery, offset) = False Then
            Return False
        End If
        If _Sys_RelayLayout.ReadData(Primery, Secondery, offset) = False Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Set the relay labels acording to the relay and card 
    ''' </summary>
    ''' <param name="relay_num">The number of the relay</param>
    ''' <param name="card_num">The switchCard of the relays</param>
    ''' <param name="Lowerlbl">The lower label</param>
    ''' <param name="Upperlbl">The Upper Label</param>
    ''' <remarks></remarks>
    Public Sub SetRelayLabels(ByVal relay_num As Integer, ByVal card_num As Integer,
                                    ByRef Lowerlbl As Label, ByRef Upperlbl As Label)
        ' Text is set even when the labels are hidden.
        Upperlbl.Visible = ShowRelayLabels(relay_num, card_num)
        Lowerlbl.Visible = ShowRelayLabels(relay_num, card_num)
        Upperlbl.Text = RelayUpperLabel(relay_num)
        Lowerlbl.Text = RelayLowerLabel(relay_num)
    End Sub
    ''' <summary>
    ''' Set the relay cards labels according to the card
    ''' Presented on the cards left natural side
    ''' </summary>
    ''' <param name="card_num">The card number</param>
    ''' <param name="Upperlbl">Upper label text</param>
    ''' <param name="MiddleLabel">Middle label text</param>
    ''' <param name="Lowerlbl">Lower label text</param>
    ''' <remarks></remarks>
    Public Sub SetCardLabels(ByVal card_num As Integer,
                                 ByRef Upperlbl As String, ByRef MiddleLabel As String, ByRef Lowerlbl As String)
        Upperlbl = CardLabelUpper(card_num)
        MiddleLabel = CardLabelMiddle(card_num)
        Lowerlbl = CardLabelLower(card_num)
    End Sub
    ''' <summary>
    ''' Fetches data from controller through serial port, where it is stored in a buffer.
    ''' Function gets data from the communication buffer and copies it to a data structure 
    ''' </summary>
    ''' <param name="Primery">Primery/sub system number</param>
    ''' <param name="Secondery">Secondery/Unit number in the system</param>
    ''' <param name="bytes_to_read">Number of bytes to read from controller (Not used)</param>
    ''' <param name="offset">Ofset to start reading from in case of paged memory (Not used)</param>
    ''' <returns>true on success; False on failure</returns>
    ''' <remarks></remarks>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal bytes_to_read As UShort, ByVal offset As UShort) As Boolean
        'Per row text
        If show_table = False Then
            Return True
        End If

        ' This overload only records the ids; it reads none of the related tables, and
        ' bytes_to_read and offset are ignored.
        m_intControllerID = Primery
        curr_secondery = Secondery

        Return True
    End Function
    
    ''' <summary>
    ''' Copy data between data structure and communication buffer
    ''' Function will copy data to be sent to controller into buffer, and incoming data into data structure
    ''' </summary>
    ''' <param name="data_direction">Data direction in relation to the controller
    ''' Buffer to Class - When data has been read from the controller, and needs to be copied into the class' structures
    ''' Class to Buffer - When data needs to be sent to the controller</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If show_table = False Then
            Return
        End If

        ' Same table order as ReadData.
        _MainScreen.CopyData(data_direction)
        _SwitchCards.CopyData(data_direction)
        _RelayLayout.CopyData(data_direction)
        _Sys_RelayLayout.CopyData(data_direction)
    End Sub

    ''' <summary>
    ''' Copy data between data structure and communication buffer and vice versa according to the table version to be presented in versions 1 to 2
    ''' The function prepare the relays to be shown to the user according to the platinum version
    ''' </summary>
    ''' <param name="dg_display">DataGrod object</param>
    ''' <returns>True</returns>
    ''' <remarks></remarks>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' This table builds no grid; it returns True so the caller carries on.
        Return True
    End Function

    ''' <summary>
    ''' Set the number of Columns and rows in table dynamically according to table version 
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()

    End Sub
    ''' <summary>
    ''' Copies data from tables_structure into DataGrid(the gui element) according to the version
    ''' </summary>
    ''' <param name="dg_table">Returns a grid data table object</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    End Sub

   ''' <summary>
    ''' Copies data from grid_data_object to tables_structure according to the version
    ''' </summary>
    ''' <param name="dg_table">grid date object </param>
    ''' <param name="dg_display">grid data object</param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    ''' <summary>
    ''' Validate the value inserterd in the row according to rules in data base or defualt
    ''' </summary>
    ''' <param name="row_num">Value of changed row </param>
    ''' <param name="col_num">Value of changed colume </param>
    ''' <param name="dg_table">Pass the agdgrid</param>
    ''' <remarks></remarks>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

#End Region


End Class
