' Centralizes application-wide notifications in one object: a caller picks a member of the Events
' enumeration and passes an optional payload to Raise_Event, and subscribers attach handlers to
' the matching Public Event. Raise_Event handles the ungrouped members itself and forwards each
' bracketed range of values to a private group method, which maps the member onto a single
' RaiseEvent. Grouping depends on the enumeration's implicit sequential numbering, so a member is
' dispatched only if it sits between its group's START and END markers. Handlers run synchronously
' inside the Raise_Event call, and the class holds nothing beyond the handler lists of its events.
Option Explicit On
''' <summary>
''' Raisers and listeners must share one instance, because handlers attached to one instance never
''' see events raised through another.
''' </summary>
Public Class clsEventsManager

    ''' <summary>
    ''' Members take implicit values counting up from 0, each one more than the member before it; an
    ''' alias written as Name = Other takes Other's value, and the next member continues from there.
    ''' The Select Case ranges in Raise_Event compare these numbers, so reordering or inserting
    ''' members changes which group method a value reaches.
    ''' </summary>
    Enum Events
        ApplicationEndRequest
        AbortControllerTableReading
        StopHousesScan
        ChangeLoadControllerTableToUIState
        ShowAlarm
        CountdownTimerExpire

        ''' <summary>
        ''' Values from here through COMMUNICATION_EVENTS_END are forwarded to
        ''' RaiseCommunicationEvents, and the marker values themselves raise nothing.
        ''' </summary>
        COMMUNICATION_EVENTS_START
        NetworkFailor
        NetworkRecovered
        DisconnectRequestByUser
        Disconnect
        ''' <summary>
        ''' The six members above are numbered 0 to 5, this marker group starts at 6, and Disconnect
        ''' is 10. This alias is also 10, and ProtocolError continues at 11, so aliases never shift
        ''' later members.
        ''' </summary>
        ControllerDisconnectRequest = Disconnect
        ProtocolError
        ReceiveProtocolError = ProtocolError
        ConnectionFailor
        COMMUNICATION_EVENTS_END

        ''' <summary>
        ''' This group has no range Case in Raise_Event, and its single member is matched by name
        ''' there, so a member added here would need its own Case.
        ''' </summary>
        COMMUNICATOR_EVENTS_START
        RequestToDisconnect
        COMMUNICATOR_EVENTS_END

        PROGRESSBAR_EVENTS_START
        BlockReceived
        UpdateProgressBar
        SetProgressBarMaxValue
        ''' <summary>
        ''' Both aliases share SetProgressBarMaxValue's value, so
        ''' Raise_Event(Events.UpdateTotalBytesToRead, 500) raises SetProgressBarMaxValue with 500.
        ''' </summary>
        UpdateProgressBarMaxValue = SetProgressBarMaxValue
        UpdateTotalBytesToRead = SetProgressBarMaxValue
        DisplayBlocksBar
        DataTransferBlocks = DisplayBlocksBar
        DBBlockReceived
        DBBlockDataUpdated = DBBlockReceived
        FreezeRNPBytesReceiveEventHandler
        ResumeRNPBytesReceiveEventHandler
        PROGRESSBAR_EVENTS_END

        SETTING_TABLES_EVENTS_START
        DoneRefreshingTable
        RefreshComplete = DoneRefreshingTable
        FeedInventoryRefreshed
        SETTING_TABLES_EVENTS_END

        COLLECT_EVENTS_START
        AbortCollectingProcess
        TableCollectStart
        TableCollectDone
        CollectSaveToDatabseStart
        CollectSaveToDatabseDone
        CollectSaveToFileStart
        CollectSaveToFileProgress
        CollectSaveToFileDone
        CollectUploadStart
        CollectUploadDone
        HouseCollectDone
        CollectProcessFinished
        CollectError
        COLLECT_EVENTS_END

        'Save/Load
        SAVE_LOAD_EVENTS_START

        'Download
        SL_ProcessStart
        SL_DownloadDataFromControllerStart
        SL_StartReadTable
        SL_ReadTableFromControllerIsInProccess
        SL_ReadTableDone
        SL_ReadTableFromControllerFailed
        SL_StartSaveTableDataToFile
        SL_SaveingToFileIsInProcess
        SL_DownloadDataFromControllerEnd
        SL_RequestAbortDownloadProcess
        SL_ResumeDownloadProcess
        SL_AbortDownloadProcess

        'Upload
        SL_UploadDataToControllerStart
        SL_StartReadTableDataFromFile
        SL_ReadTableFromFileIsInProccess
        SL_ReadTableFromFileDone
        SL_ReadTableFromFileFailed
        SL_StartTransmitTableDataToContoller
        SL_TransmitingDataToControllerIsInProcess
        SL_TransmitingDataToControllerDone
        SL_TransmitingDataToControllerFailed
        SL_UploadDataToControllerEnd
        SL_RequestAbortUploadProcess
        SL_ResumeUploadProcess
        SL_AbortUploadProcess
        SL_ProcessFinish

        'Save/Load
        SAVE_LOAD_EVENTS_END

    End Enum


    ''' <summary>
    ''' Handlers are attached with AddHandler or WithEvents and Handles on the instance, and
    ''' RaiseEvent on an event with no handlers does nothing.
    ''' </summary>
    Public Event AbortControllerTableReading()
    Public Event StopHousesScan()
    Public Event ApplicationEndRequest()
    Public Event ChangeLoadControllerTableToUIState(ByVal NewState As Object)
    Public Event RequestToDisconnect()
    ''' <summary>
    ''' Handlers of this event receive what callers request as Events.NetworkRecovered, as mapped in
    ''' RaiseCommunicationEvents.
    ''' </summary>
    Public Event CommunicationRecovered()
    Public Event NetworkFailor()
    Public Event NetworkRecovered()
    ''' <summary>
    ''' Typed Integer, so the dispatcher converts its Object payload with CInt before raising it;
    ''' the same holds for SetProgressBarMaxValue and HouseCollectDone.
    ''' </summary>
    Public Event BlockReceived(ByVal BlockNumber As Integer)
    Public Event DBBlockReceived(ByVal BlockData As Object)
    Public Event UpdateProgressBar(ByVal ProgressBarUpdateData As Object)
    Public Event SetProgressBarMaxValue(ByVal MaxValue As Integer)
    Public Event FreezeRNPBytesReceiveEventHandler()
    Public Event ResumeRNPBytesReceiveEventHandler()
    Public Event DisplayBlocksBar()
    Public Event DisconnectRequestByUser()
    Public Event DoneRefreshingTable()

    'GUI ONLY
    Public Event AbortCollectingProcess()
    Public Event TableCollectStart(ByVal TableInfo As Object)
    Public Event TableCollectDone(ByVal TableInfo As Object)
    Public Event CollectSaveToDatabseStart()
    Public Event CollectSaveToDatabseDone()
    Public Event HouseCollectDone(ByVal HouseID As Integer)
    Public Event CollectSaveToFileStart(ByVal Info As Object)
    Public Event CollectSaveToFileDone(ByVal Info As Object)
    Public Event CollectSaveToFileProgress(ByVal Info As Object)
    Public Event CollectUploadStart(ByVal Info As Object)
    Public Event CollectUploadDone(ByVal Info As Object)
    Public Event CollectProcessFinished()
    Public Event CollectError(ByVal ErrorInfo As Object)

    ''' <summary>
    ''' Payloads declared As Object are passed through unchanged, so handlers must cast them to
    ''' whatever type the raiser supplied, and they get Nothing when Raise_Event was called without
    ''' a parameter.
    ''' </summary>
    Public Event ProtocolError(ByVal objProtocolError As Object)
    Public Event ConnectionFailor(ByVal FailorInfo As Object)
    Public Event ShowAlarm()
    Public Event CountdownTimerExpire(ByVal CountdownTarget As Object)

    ' SRAM CONTROLLER DOWNLOAD EVENTS
    Public Event SL_ProcessStart()
    ''' <summary>
    ''' Events carrying GUIInfo receive the EventParam given to Raise_Event as is, while the
    ''' parameterless progress events in this block drop any payload the caller passes.
    ''' </summary>
    Public Event SL_DownloadDataFromControllerStart(GUIInfo As Object)
    Public Event SL_StartReadTable(GUIInfo As Object)
    Public Event SL_ReadTableFromControllerIsInProccess()
    Public Event SL_ReadTableDone(GUIInfo As Object)
    Public Event SL_ReadTableFromControllerFailed(GUIInfo As Object)

    Public Event SL_StartSaveTableDataToFile(GUIInfo As Object)
    Public Event SL_SaveingToFileIsInProcess()

    Public Event SL_DownloadDataFromControllerEnd(GUIInfo As Object)
    Public Event SL_RequestAbortDownloadProcess()
    Public Event SL_ResumeDownloadProcess()
    Public Event SL_AbortDownloadProcess()

    ' SRAM CONTROLLER UPLOAD EVENTS
    Public Event SL_UploadDataToControllerStart(GUIInfo As Object)
    Public Event SL_StartReadTableDataFromFile(GUIInfo As Object)
    Public Event SL_ReadTableFromFileIsInProccess()
    Public Event SL_ReadTableFromFileDone(GUIInfo As Object)
    Public Event SL_ReadTableFromFileFailed(GUIInfo As Object)
    Public Event SL_StartTransmitTableDataToContoller(GUIInfo As Object)
    Public Event SL_TransmitingDataToControllerIsInProcess()
    Public Event SL_TransmitingDataToControllerDone(GUIInfo As Object)
    Public Event SL_TransmitingDataToControllerFailed(GUIInfo As Object)
    Public Event SL_UploadDataToControllerEnd(GUIInfo As Object)
    Public Event SL_RequestAbortUploadProcess()
    Public Event SL_ResumeUploadProcess()
    Public Event SL_AbortUploadProcess()
    Public Event SL_ProcessFinish()

    Public Sub New()
    End Sub

    ''' <summary>
    ''' This is the single entry point for raising, and it dispatches on the numeric value of
    ''' RequestedEvent. Ungrouped members are raised directly; otherwise the value and payload go to
    ''' the group method whose START to END range contains it. Values with no match, including every
    ''' marker, return without raising anything. RaiseEvent calls handlers synchronously in attach
    ''' order, so an exception thrown by a handler propagates out of this call to the raiser.
    ''' </summary>
    Public Sub Raise_Event(ByVal RequestedEvent As Events, Optional ByVal EventParam As Object = Nothing)

        Select Case RequestedEvent

            Case Events.AbortControllerTableReading
                RaiseEvent AbortControllerTableReading()

            Case Events.StopHousesScan
                RaiseEvent StopHousesScan()

            Case Events.ApplicationEndRequest
                RaiseEvent ApplicationEndRequest()

            ' EventParam defaults to Nothing, so handlers see Nothing when the caller omits it.
            Case Events.CountdownTimerExpire
                RaiseEvent CountdownTimerExpire(EventParam)

            Case Events.ChangeLoadControllerTableToUIState
                RaiseEvent ChangeLoadControllerTableToUIState(EventParam)

            Case Events.ShowAlarm
                RaiseEvent ShowAlarm()

            Case Events.RequestToDisconnect
                RaiseEvent RequestToDisconnect()

            ' Range bounds are inclusive and compare numbers, so aliases fall in the same range as
            ' their target. For example, ReceiveProtocolError is 11, which lies within 6 To 13.
            Case Events.COMMUNICATION_EVENTS_START To Events.COMMUNICATION_EVENTS_END
                Me.RaiseCommunicationEvents(RequestedEvent, EventParam)

            Case Events.PROGRESSBAR_EVENTS_START To Events.PROGRESSBAR_EVENTS_END
                RaiseProgressBarEvents(RequestedEvent, EventParam)

            Case Events.SETTING_TABLES_EVENTS_START To Events.SETTING_TABLES_EVENTS_END
                Me.RaiseSettingTablesEvents(RequestedEvent, EventParam)

            Case Events.COLLECT_EVENTS_START To Events.COLLECT_EVENTS_END
                Me.RaiseCollectEvents(RequestedEvent, EventParam)

            Case Events.SAVE_LOAD_EVENTS_START To Events.SAVE_LOAD_EVENTS_END
                Me.RaiseSaveAndLoadEvents(RequestedEvent, EventParam)

        End Select

    End Sub

    ''' <summary>
    ''' Only values from the communication range arrive here, and an alias resolves to its target's
    ''' Case, so ReceiveProtocolError raises ProtocolError.
    ''' </summary>
    Private Sub RaiseCommunicationEvents(ByVal RequestedEvent As Events, ByVal EventParam As Object)

        Select Case RequestedEvent

            ' The requested member and the raised event differ here: NetworkRecovered is delivered
            ' to CommunicationRecovered handlers.
            Case Events.NetworkRecovered
                RaiseEvent CommunicationRecovered()

            Case Events.NetworkFailor
                RaiseEvent NetworkFailor()

            Case Events.DisconnectRequestByUser
                RaiseEvent DisconnectRequestByUser()

            Case Events.ProtocolError
                RaiseEvent ProtocolError(EventParam)

            Case Events.ConnectionFailor
                RaiseEvent ConnectionFailor(EventParam)

        End Select

    End Sub

    Private Sub RaiseProgressBarEvents(ByVal RequestedEvent As Events, ByVal EventParam As Object)

        Select Case RequestedEvent

            Case Events.BlockReceived
                ' CInt converts the Object payload. Nothing becomes 0, a numeric string such as
                ' "12" becomes 12, and a fractional value rounds to the nearest even integer (2.5
                ' gives 2). A non-numeric value throws InvalidCastException, and one outside the
                ' Integer range throws OverflowException, both back to the raiser.
                RaiseEvent BlockReceived(CInt(EventParam))
            Case Events.DBBlockReceived
                RaiseEvent DBBlockReceived(EventParam)

            Case Events.UpdateProgressBar
                RaiseEvent UpdateProgressBar(EventParam)

            Case Events.SetProgressBarMaxValue
                ' This uses the same conversion as BlockReceived, and callers using
                ' UpdateProgressBarMaxValue or UpdateTotalBytesToRead land here too.
                RaiseEvent SetProgressBarMaxValue(CInt(EventParam))

            ' Freeze and resume carry no payload, and this class does not record which of the two
            ' was raised last, so pairing them is up to the raisers.
            Case Events.FreezeRNPBytesReceiveEventHandler
                RaiseEvent FreezeRNPBytesReceiveEventHandler()

            Case Events.ResumeRNPBytesReceiveEventHandler
                RaiseEvent ResumeRNPBytesReceiveEventHandler()

            Case Events.DisplayBlocksBar
                RaiseEvent DisplayBlocksBar()

        End Select
    End Sub

    ''' <summary>
    ''' Only DoneRefreshingTable, or its alias RefreshComplete, raises anything here, and EventParam
    ''' is not used.
    ''' </summary>
    Private Sub RaiseSettingTablesEvents(ByVal RequestedEvent As Events, ByVal EventParam As Object)

        Select Case RequestedEvent

            Case Events.DoneRefreshingTable
                RaiseEvent DoneRefreshingTable()

        End Select
    End Sub

    ''' <summary>
    ''' Case order here differs from the enum order, which has no effect because each value matches
    ''' exactly one Case.
    ''' </summary>
    Private Sub RaiseCollectEvents(ByVal RequestedEvent As Events, ByVal EventParam As Object)

        Select Case RequestedEvent

            Case Events.TableCollectDone
                RaiseEvent TableCollectDone(EventParam)

            Case Events.TableCollectStart
                RaiseEvent TableCollectStart(EventParam)

            Case Events.AbortCollectingProcess
                RaiseEvent AbortCollectingProcess()

            Case Events.CollectSaveToFileStart
                RaiseEvent CollectSaveToFileStart(EventParam)

            Case Events.CollectUploadStart
                RaiseEvent CollectUploadStart(EventParam)

            Case Events.CollectUploadDone
                RaiseEvent CollectUploadDone(EventParam)

            Case Events.CollectSaveToFileProgress
                RaiseEvent CollectSaveToFileProgress(EventParam)

            Case Events.CollectSaveToFileDone
                RaiseEvent CollectSaveToFileDone(EventParam)

            Case Events.CollectProcessFinished
                RaiseEvent CollectProcessFinished()

            ' The house identifier goes through CInt, so a call without a payload reports house 0.
            Case Events.HouseCollectDone
                RaiseEvent HouseCollectDone(CInt(EventParam))

            Case Events.CollectError
                RaiseEvent CollectError(EventParam)

            Case Events.CollectSaveToDatabseStart
                RaiseEvent CollectSaveToDatabseStart()

            Case Events.CollectSaveToDatabseDone
                RaiseEvent CollectSaveToDatabseDone()

        End Select
    End Sub

    ''' <summary>
    ''' Each call raises exactly one event, and nothing here checks sequence, so a Done or End event
    ''' can be raised without its matching Start.
    ''' </summary>
    Private Sub RaiseSaveAndLoadEvents(ByVal RequestedEvent As Events, ByVal EventParam As Object)

        Select Case RequestedEvent

            Case Events.SL_ProcessStart
                RaiseEvent SL_ProcessStart()

            Case Events.SL_DownloadDataFromControllerStart
                RaiseEvent SL_DownloadDataFromControllerStart(EventParam)

            Case Events.SL_StartReadTable


                RaiseEvent SL_StartReadTable(EventParam)

            Case Events.SL_ReadTableFromControllerIsInProccess
                RaiseEvent SL_ReadTableFromControllerIsInProccess()

            Case Events.SL_ReadTableDone

                RaiseEvent SL_ReadTableDone(EventParam)

            Case Events.SL_ReadTableFromControllerFailed

                RaiseEvent SL_ReadTableFromControllerFailed(EventParam)

            Case Events.SL_StartSaveTableDataToFile

                RaiseEvent SL_StartSaveTableDataToFile(EventParam)

            Case Events.SL_SaveingToFileIsInProcess
                RaiseEvent SL_SaveingToFileIsInProcess()

            Case Events.SL_DownloadDataFromControllerEnd
                RaiseEvent SL_DownloadDataFromControllerEnd(EventParam)

            Case Events.SL_RequestAbortDownloadProcess
                RaiseEvent SL_RequestAbortDownloadProcess()

            Case Events.SL_ResumeDownloadProcess
                RaiseEvent SL_ResumeDownloadProcess()

            Case Events.SL_AbortDownloadProcess
                RaiseEvent SL_AbortDownloadProcess()

            ' Upload events mirror the download ones: Start and End events and the Done and Failed
            ' results carry GUIInfo, the in-process events have no payload, and the Request,
            ' Resume and Abort signals take no arguments.
            Case Events.SL_UploadDataToControllerStart
                RaiseEvent SL_UploadDataToControllerStart(EventParam)

            Case Events.SL_StartReadTableDataFromFile
                RaiseEvent SL_StartReadTableDataFromFile(EventParam)

            Case Events.SL_ReadTableFromFileIsInProccess
                RaiseEvent SL_ReadTableFromFileIsInProccess()

            Case Events.SL_ReadTableFromFileDone
                RaiseEvent SL_ReadTableFromFileDone(EventParam)

            Case Events.SL_ReadTableFromFileFailed
                RaiseEvent SL_ReadTableFromFileFailed(EventParam)

            Case Events.SL_StartTransmitTableDataToContoller
                RaiseEvent SL_StartTransmitTableDataToContoller(EventParam)

            Case Events.SL_TransmitingDataToControllerIsInProcess
                RaiseEvent SL_TransmitingDataToControllerIsInProcess()

            Case Events.SL_TransmitingDataToControllerDone
                RaiseEvent SL_TransmitingDataToControllerDone(EventParam)

            Case Events.SL_TransmitingDataToControllerFailed
                RaiseEvent SL_TransmitingDataToControllerFailed(EventParam)

            Case Events.SL_UploadDataToControllerEnd
                RaiseEvent SL_UploadDataToControllerEnd(EventParam)

            Case Events.SL_RequestAbortUploadProcess
                RaiseEvent SL_RequestAbortUploadProcess()

            Case Events.SL_ResumeUploadProcess
                RaiseEvent SL_ResumeUploadProcess()

            Case Events.SL_AbortUploadProcess
                RaiseEvent SL_AbortUploadProcess()

            ' SL_ProcessStart and SL_ProcessFinish bracket both directions, and they are raised
            ' only when a caller asks for them, not automatically after an End event.
            Case Events.SL_ProcessFinish
                RaiseEvent SL_ProcessFinish()

        End Select
    End Sub

End Class
