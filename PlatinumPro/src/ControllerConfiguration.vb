''' <summary>
''' Holds the configurations read from one Platinum controller (hardware cards, IO map, program
''' setup ...) and its signatures, and answers the tables' questions about cards and channels.
''' The signatures last saved are kept in a file per farm and controller under the setting folder.
''' </summary>
Namespace Global.ControllerConfiguration

    ''' <summary>
    ''' Configurations are held only in memory and enter only through UpdateConfiguration. Every
    ''' card and channel query reads them again on each call, so the answers always follow the
    ''' hardware and IO map configurations last stored.
    ''' </summary>
    Public Class clsControllerConfiguratorManager
        Implements IDisposable

        ''' <summary>
        ''' Picks which field DeviceSpecailDataValue returns; NormalyColse is its only member.
        ''' </summary>
        Public Enum DeviceSpecailData
            NormalyColse
        End Enum

        ''' <summary>
        ''' Values are untyped. Cards and OutputDevices cast them with TryCast, so a value of the
        ''' wrong type reads as no cards or no devices.
        ''' </summary>
        Private m_dicConfigurations As New Dictionary(Of ConfigurationType, Object)
        ''' <summary>
        ''' Filled only by SetCurrentSignatures. Its keys decide which kinds SignatureHasChanged and
        ''' CheckAndUpdateAllSignatures look at.
        ''' </summary>
        Private m_dicCurrentSignatures As New Dictionary(Of SignatureType, String)
        ''' <summary>
        ''' Mirrors the signatures file. SaveSignature rewrites the file from this whole dictionary.
        ''' </summary>
        Private m_dicSavedSignatures As New Dictionary(Of SignatureType, String)
        Private m_strSignaturesFile As String

        Public Sub New(ByVal SettingFolder As String, ByVal FarmName As String, ByVal ControllerInfo As Object, ByVal SystemSignature As String, ByVal ProgramSignature As String, ByVal IOMapSignature As String)
            ' ControllerInfo is late bound. If reading ControllerID throws, the exception is
            ' swallowed and the file uses controller 0.
            Dim intControllerID As Integer = 0
            Try
                intControllerID = ControllerInfo.ControllerID
            Catch
            End Try
            ' A Nothing folder or farm becomes an empty string. For example, farm "North" with
            ' controller 3 gives "North_3_Signatures.txt" under the setting folder; with no folder
            ' the path is relative.
            m_strSignaturesFile = System.IO.Path.Combine(If(SettingFolder, ""), If(FarmName, "") & "_" & intControllerID & "_Signatures.txt")
            ' The argument order must match the kind order in SetCurrentSignatures.
            SetCurrentSignatures(New List(Of String)(New String() {SystemSignature, ProgramSignature, IOMapSignature}))
            ' Runs after the current signatures are set; the two dictionaries are independent.
            LoadSavedSignatures()
        End Sub

#Region "Configurations"
        Public Function GetConfiguration(ByVal Type As ConfigurationType) As Object
            If m_dicConfigurations.ContainsKey(Type) Then Return m_dicConfigurations(Type)
            Return Nothing
        End Function

        ''' <summary>
        ''' Replaces any earlier configuration of this kind. Storing Nothing still makes the kind
        ''' count as held in SignatureHasChanged, which tests only ContainsKey.
        ''' </summary>
        Public Sub UpdateConfiguration(ByVal Type As ConfigurationType, ByVal Configuration As Object)
            m_dicConfigurations(Type) = Configuration
        End Sub

        ''' <summary>
        ''' Returns the hardware configuration's own CardsMap list, or a new empty list when no
        ''' hardware configuration is held.
        ''' </summary>
        Private ReadOnly Property Cards() As List(Of CardAttribute)
            Get
                Dim objHardware As CardsConfigData = TryCast(GetConfiguration(ConfigurationType.HardwareConfiguration), CardsConfigData)
                If objHardware Is Nothing Then Return New List(Of CardAttribute)
                Return objHardware.CardsMap
            End Get
        End Property

        Private ReadOnly Property OutputDevices() As List(Of DeviceConfigData)
            Get
                Dim objIOMap As IOMap = TryCast(GetConfiguration(ConfigurationType.IOMapping), IOMap)
                If objIOMap Is Nothing Then Return New List(Of DeviceConfigData)
                Return objIOMap.OutputDevicesMap
            End Get
        End Property
#End Region

#Region "Signatures"
        ''' <summary>
        ''' System, program and IO-map signatures in this order, as the controller reports them.
        ''' </summary>
        Private Sub SetCurrentSignatures(ByVal Signatures As List(Of String))
            ' Signatures(i) is stored under arrTypes(i).
            Dim arrTypes() As SignatureType = {SignatureType.ControllerSystem, SignatureType.ControllerProgramConfig, SignatureType.IoMap}
            ' Extra entries are ignored. Missing ones leave the later kinds as they were, so 2
            ' signatures update only system and program. Signatures must not be Nothing.
            For i As Integer = 0 To Math.Min(Signatures.Count, arrTypes.Length) - 1
                m_dicCurrentSignatures(arrTypes(i)) = If(Signatures(i), "")
            Next
        End Sub

        Private Sub LoadSavedSignatures()
            ' Cleared first, so with no file nothing counts as saved and SignatureHasChanged
            ' reports every reported kind whose configuration is held as changed.
            m_dicSavedSignatures.Clear()
            If Not System.IO.File.Exists(m_strSignaturesFile) Then Exit Sub
            For Each strLine As String In System.IO.File.ReadAllLines(m_strSignaturesFile)
                ' Each line is "number=signature", split at the first '='. The signature may
                ' therefore contain '=': "2=AB=1" gives kind 2 with "AB=1".
                Dim intPos As Integer = strLine.IndexOf("="c)
                Dim intType As Integer
                ' Lines with no '=', a leading '=', or a non-integer number are skipped. Any
                ' integer is accepted as a kind, and a later duplicate line overrides an earlier
                ' one.
                If intPos > 0 AndAlso Integer.TryParse(strLine.Substring(0, intPos), intType) Then
                    m_dicSavedSignatures(CType(intType, SignatureType)) = strLine.Substring(intPos + 1)
                End If
            Next
        End Sub

        ''' <summary>
        ''' True when the signature of this kind differs from the one saved last; with no kind,
        ''' when any of them does. A kind the controller never reported has not changed; a kind whose
        ''' configuration is not held here (they are kept in memory only, so after a restart) has.
        ''' </summary>
        Public Function SignatureHasChanged(Optional ByVal Type As Object = Nothing) As Boolean
            If Type Is Nothing Then
                ' With no kind, each reported kind is tested through the single-kind path below.
                Return m_dicCurrentSignatures.Keys.Any(Function(x) SignatureHasChanged(x))
            End If
            ' Type must hold a value convertible to SignatureType, since it arrives as Object.
            Dim enumType As SignatureType = CType(Type, SignatureType)
            ' The order of these tests sets precedence. A kind that was not reported wins over a
            ' missing configuration, which wins over a missing saved value.
            If Not m_dicCurrentSignatures.ContainsKey(enumType) Then Return False
            ' The system, program and IO map signatures stand for the hardware, program and IO map configurations, numbered alike.
            If Not m_dicConfigurations.ContainsKey(CType(CInt(enumType), ConfigurationType)) Then Return True
            If Not m_dicSavedSignatures.ContainsKey(enumType) Then Return True
            Return m_dicSavedSignatures(enumType) <> m_dicCurrentSignatures(enumType)
        End Function

        Public Sub SaveSignature(ByVal Type As SignatureType)
            ' A kind that was never reported cannot be saved.
            If Not m_dicCurrentSignatures.ContainsKey(Type) Then Exit Sub
            ' Memory is updated before the write. If the write fails, SignatureHasChanged already
            ' reports no change while the file keeps the old value.
            m_dicSavedSignatures(Type) = m_dicCurrentSignatures(Type)
            Try
                ' Writes in the same "number=signature" format that LoadSavedSignatures reads, one
                ' line per saved kind.
                System.IO.File.WriteAllLines(m_strSignaturesFile, m_dicSavedSignatures.Select(Function(x) CInt(x.Key) & "=" & x.Value).ToArray)
            Catch ex As Exception
                Utilities.WriteErrorToFile("clsControllerConfiguratorManager", "SaveSignature", 0, 0, ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' With UpdateSignatures takes the controller's new signatures (system, program, IO map);
        ''' ChangeInfo lists the kinds that differ from the saved ones.
        ''' </summary>
        Public Sub CheckAndUpdateAllSignatures(ByVal Signatures As List(Of String), ByRef ChangeInfo As String, ByVal UpdateSignatures As Boolean)
            ' When UpdateSignatures is False, the change list uses the signatures already held.
            If UpdateSignatures Then SetCurrentSignatures(Signatures)
            ' Enum names of the changed kinds joined by ", ". The result is an empty string when
            ' nothing changed.
            ChangeInfo = String.Join(", ", m_dicCurrentSignatures.Keys.Where(Function(x) SignatureHasChanged(x)).Select(Function(x) x.ToString).ToArray)
        End Sub
#End Region

#Region "Cards"
        ''' <summary>
        ''' A new list in hardware order on each call. Positions in it are the card indices used by
        ''' CardSubType and CardByChannel.
        ''' </summary>
        Private Function CardsOf(ByVal Kind As CARD_KIND) As List(Of CardAttribute)
            Return Cards.Where(Function(x) x.CardKind = Kind).ToList
        End Function

        Public Function TotalCards(ByVal Kind As CARD_KIND) As Integer
            Return CardsOf(Kind).Count
        End Function

        Public Function CardExist(ByVal Kind As CARD_KIND) As Boolean
            Return TotalCards(Kind) > 0
        End Function

        Public Function TotalCardChannels(ByVal Kind As CARD_KIND) As Integer
            Return CardsOf(Kind).Sum(Function(x) CInt(x.CardTotalChannels))
        End Function

        ''' <summary>
        ''' Takes the first card's channel count as the count for every card of the kind; 0 when
        ''' there are none.
        ''' </summary>
        Public Function NumberOfChannelsPerCard(ByVal Kind As CARD_KIND) As Integer
            Dim listCards As List(Of CardAttribute) = CardsOf(Kind)
            If listCards.Count = 0 Then Return 0
            Return listCards(0).CardTotalChannels
        End Function

        Public Function CardSubType(ByVal Kind As CARD_KIND, ByVal Index As Integer) As RelayCardType
            Dim listCards As List(Of CardAttribute) = CardsOf(Kind)
            ' Index is 0-based among cards of this kind only. An out-of-range index gives NONE.
            If Index < 0 OrElse Index >= listCards.Count Then Return RelayCardType.NONE
            Return listCards(Index).CardSubType
        End Function

        ''' <summary>
        ''' The card of this kind that holds the channel (1-based within the kind), or Nothing.
        ''' </summary>
        Private Function CardByChannel(ByVal Kind As CARD_KIND, ByVal Channel As Integer, ByRef ChannelInCard As Integer) As CardAttribute?
            ' Walks the cards in order, subtracting each card's channel count. With cards of 8 and
            ' 16 channels, channel 12 gives 11, then 3 on the second card.
            ChannelInCard = Channel - 1
            For Each objCard As CardAttribute In CardsOf(Kind)
                ' A channel of 0 or less leaves ChannelInCard negative, which is below any count,
                ' so the first card is returned.
                If ChannelInCard < objCard.CardTotalChannels Then Return objCard
                ChannelInCard -= objCard.CardTotalChannels
            Next
            ' Past the last card, ChannelInCard keeps the leftover after subtracting all cards.
            Return Nothing
        End Function

        Public Function CardSlotNumber(ByVal Kind As CARD_KIND, ByVal Channel As Integer) As Integer
            Dim intInCard As Integer
            Dim objCard As CardAttribute? = CardByChannel(Kind, Channel, intInCard)
            ' 0 when no card holds the channel.
            Return If(objCard.HasValue, objCard.Value.CardSlotNumber, 0)
        End Function

        Public Function CardEnumNumberByChannel(ByVal Kind As CARD_KIND, ByVal Channel As Integer) As Integer
            Dim intInCard As Integer
            Dim objCard As CardAttribute? = CardByChannel(Kind, Channel, intInCard)
            Return If(objCard.HasValue, objCard.Value.CardEnumNum, 0)
        End Function

        Public Function CardBoxByChannel(ByVal Kind As CARD_KIND, ByVal Channel As Integer) As Integer
            Dim intInCard As Integer
            Dim objCard As CardAttribute? = CardByChannel(Kind, Channel, intInCard)
            Return If(objCard.HasValue, objCard.Value.CardBox, 0)
        End Function

        ''' <summary>
        ''' The 1-based channel number on its own card.
        ''' </summary>
        Public Function ActualChannelNumber(ByVal Kind As CARD_KIND, ByVal Channel As Integer) As Integer
            Dim intInCard As Integer
            ' The card found is ignored. With one 8-channel card, channel 10 leaves 1 and returns
            ' 2, so the channel must be in range.
            CardByChannel(Kind, Channel, intInCard)
            Return intInCard + 1
        End Function

        Public Function FirstExistChannelNumber(ByVal Kind As CARD_KIND) As Integer
            Dim listCards As List(Of CardAttribute) = CardsOf(Kind)
            If listCards.Count = 0 Then Return 0
            ' Smallest first absolute channel among cards of the kind. The result is 0 also when
            ' no such card exists.
            Return listCards.Min(Function(x) x.CardFirstAbsChannel)
        End Function

        Public Function LastExistChannelNumber(ByVal Kind As CARD_KIND) As Integer
            Dim listCards As List(Of CardAttribute) = CardsOf(Kind)
            If listCards.Count = 0 Then Return -1
            ' The last channel is first + total - 1, so a card at 16 with 8 channels ends at 23.
            ' The -1 for no cards makes a loop from 0 to last run zero times.
            Return listCards.Max(Function(x) x.CardFirstAbsChannel + x.CardTotalChannels - 1)
        End Function

        Public ReadOnly Property TotalAnalogInChannels() As Integer
            Get
                Return TotalCardChannels(CARD_KIND.ANALOG_IN_CARD)
            End Get
        End Property

        Public ReadOnly Property TotalDigitalInChannels() As Integer
            Get
                Return TotalCardChannels(CARD_KIND.DIGITAL_IN_CARD)
            End Get
        End Property

        Public ReadOnly Property TotalRledsCard() As Integer
            Get
                Return TotalCards(CARD_KIND.RLED_CARD)
            End Get
        End Property

        Public ReadOnly Property TotalRledInChannels() As Integer
            Get
                Return TotalCardChannels(CARD_KIND.RLED_CARD)
            End Get
        End Property

        Public ReadOnly Property TotalJalberaDriveChannels() As Integer
            Get
                Return TotalCardChannels(CARD_KIND.RDT5_CARD)
            End Get
        End Property
#End Region

#Region "Relays"
        ''' <summary>
        ''' Relay cards in hardware order. The four lists below are parallel by index, so element i
        ''' of each describes the same card while the hardware configuration is unchanged.
        ''' </summary>
        Private ReadOnly Property RelayCards() As List(Of CardAttribute)
            Get
                Return CardsOf(CARD_KIND.RELAY_CARD)
            End Get
        End Property

        Private Function TotalRelayCardsOfType(ByVal Type As RelayCardType) As Integer
            Return RelayCards.Where(Function(x) x.CardSubType = Type).Count
        End Function

        Public ReadOnly Property TotalRelays() As Integer
            Get
                Return TotalCardChannels(CARD_KIND.RELAY_CARD)
            End Get
        End Property

        Public ReadOnly Property InstalledRelaysCard() As List(Of RelayCardType)
            Get
                Return RelayCards.Select(Function(x) x.CardSubType).ToList
            End Get
        End Property

        Public ReadOnly Property InstalledRelaysCardSlots() As List(Of Byte)
            Get
                Return RelayCards.Select(Function(x) x.CardSlotNumber).ToList
            End Get
        End Property

        Public ReadOnly Property TotalChannelsPerRelayCard() As List(Of Byte)
            Get
                Return RelayCards.Select(Function(x) x.CardTotalChannels).ToList
            End Get
        End Property

        Public ReadOnly Property FirstAbsChannelsPerRelayCard() As List(Of Integer)
            Get
                Return RelayCards.Select(Function(x) x.CardFirstAbsChannel).ToList
            End Get
        End Property

        ''' <summary>
        ''' The first relay card in list order with this slot wins; NONE when no relay card is in
        ''' the slot.
        ''' </summary>
        Public Function RelayCardTypeBySlotNumber(ByVal SlotNumber As Integer) As RelayCardType
            For Each objCard As CardAttribute In RelayCards
                If objCard.CardSlotNumber = SlotNumber Then Return objCard.CardSubType
            Next
            Return RelayCardType.NONE
        End Function

        Public ReadOnly Property TotalNormalyOpenRelaysCard() As Integer
            Get
                Return TotalRelayCardsOfType(RelayCardType.NO)
            End Get
        End Property

        Public ReadOnly Property TotalNormalyCloseRelaysCard() As Integer
            Get
                Return TotalRelayCardsOfType(RelayCardType.NC)
            End Get
        End Property

        Public ReadOnly Property TotalWintchRelaysCard() As Integer
            Get
                Return TotalRelayCardsOfType(RelayCardType.WINCH)
            End Get
        End Property

        Public ReadOnly Property TotalEmergencyCard() As Integer
            Get
                Return TotalRelayCardsOfType(RelayCardType.EMERGENCY)
            End Get
        End Property

        ''' <summary>
        ''' Relay cards that report the current of their relays: the ON/OFF-auto kinds.
        ''' </summary>
        Public ReadOnly Property TotalCurrentSenseRelaysCard() As Integer
            Get
                Return TotalRelayCardsOfType(RelayCardType.OFF_ON_auto) + TotalRelayCardsOfType(RelayCardType.ON_OFF_auto)
            End Get
        End Property

        Public ReadOnly Property TotalWintchRelaysCurrentCard() As Integer
            Get
                ' Counts the same cards as TotalWintchRelaysCard.
                Return TotalWintchRelaysCard
            End Get
        End Property

        ''' <summary>
        ''' True when an output device of the IO map sits on this absolute relay channel.
        ''' </summary>
        Public Function IsRelayActualyConnected(ByVal AbsChannel As Integer) As Boolean
            ' Compares with the device's stored AbsChannel directly. DeviceSpecailDataValue
            ' instead takes a 1-based relay and subtracts 1.
            Return OutputDevices.Any(Function(x) x.CardKind = CARD_KIND.RELAY_CARD And x.AbsChannel = AbsChannel)
        End Function

        ''' <summary>
        ''' Data of the output device on the 1-based relay channel; 0 when none sits there.
        ''' </summary>
        Public Function DeviceSpecailDataValue(ByVal Relay As Integer, ByVal Data As DeviceSpecailData) As Object
            For Each objDevice As DeviceConfigData In OutputDevices
                ' Relay 5 matches a device whose AbsChannel is 4. The first matching device in the
                ' IO map wins.
                If objDevice.CardKind = CARD_KIND.RELAY_CARD And objDevice.AbsChannel = Relay - 1 Then
                    Select Case Data
                        Case DeviceSpecailData.NormalyColse
                            Return objDevice.NormalyClose
                    End Select
                End If
            Next
            ' The boxed Integer 0 is returned both when no device sits on the relay and for a Data
            ' value with no case.
            Return 0
        End Function
#End Region

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only configurations are cleared. Signatures stay, and the object still answers: card
            ' queries give zero or empty, and reported kinds count as changed.
            m_dicConfigurations.Clear()
        End Sub

    End Class

End Namespace
