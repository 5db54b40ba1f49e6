' Cycles through a list of registered hot-key tables, reading them one at a time and telling
' subscribers the outcome. A 2-second Windows Forms timer drives the state field
' m_HotKeyTableState. START_READ starts a background thread running ReadHotKey, and READING keeps
' polling. READ_DONE and READ_FAILED raise events, apply any pending removal and move to the next
' entry, wrapping at the end of the list. RemoveHotKeyTable only records a removal request in a
' single slot, and the tick applies it after the current read, so entries are never removed while
' a thread is reading them. Handlers receive an array of {hot key number, house ID}.
Imports SolnoLio
Imports DalnoMex
Public Class clsHotKeysManager

   ' Finals:
   Private Enum HotKeysEvents
       CompleteReadOK = 0
       CompleteReadFailed
       HotKeyRemoved
   End Enum
   Private Enum HotKeysStatus
       IDLE = 0
       START_READ
       READING
       READ_FAILED
       READ_DONE
   End Enum
   Private Enum Hot_Keys
       TemperatureAndHumidity
       Curve
       CurtainPosition
       BirdScales
       Lights
       AnalogOutput
       Natural_Status
       SensorOutScreen
       WeatherStation
       WaterConsumption
       FeedConsumption
   End Enum
   ''' <summary>
   ''' One polled entry. m_objTable holds the table object and is compared by its ToString value, so
   ''' the table's ToString must equal the name callers pass when looking it up or removing it.
   ''' </summary>
   Private Structure HotKeyTablePreference
       Dim m_objTable As Object
       Dim m_intHouseID As Integer
       Dim m_intHotKeyNumber As Integer
   End Structure
   Private Structure RegisterdActionsHandlers
       Dim EventRequested As HotKeysEvents
       Dim EventsHandler As Action(Of Integer())
   End Structure
   ''' <summary>
   ''' Taken only by ReadHotKey, so two reading threads never run together.
   ''' </summary>
   Private _SyncLockObj As New Object
   Private m_listHotKeysPreference As New List(Of HotKeyTablePreference)
   ''' <summary>
   ''' -1 means no polling session is active; AddTableToList and RemoveHotKey use it as that marker.
   ''' </summary>
   Private m_intCurrentHotKeyIndex As Integer = -1
   Private WithEvents m_timer As New Windows.Forms.Timer
   Private m_HotKeyTableState As HotKeysStatus = HotKeysStatus.IDLE
   Private m_HotKeyReadingThread As Threading.Thread
   Private m_listEventsHandlers As New List(Of RegisterdActionsHandlers)
   ''' <summary>
   ''' Single pending-removal slot; an m_intHotKeyNumber of -1 means nothing is pending. A later
   ''' request overwrites one not yet applied.
   ''' </summary>
   Private m_objHotKeyToClosePreference As HotKeyTablePreference = Nothing
   Private m_listStrHotKeysNames As List(Of String)
   Sub New(ByVal HotKeysLanguageName As List(Of String))
       ' Constructor
       m_timer.Stop()
       ' Each state step waits one 2000 ms tick, so a read takes at least two ticks: one to start
       ' the thread and one to see its result.
       m_timer.Interval = 2000
       ' The field is a structure, so it can be assigned directly; -1 marks that no removal is
       ' pending.
       m_objHotKeyToClosePreference.m_intHotKeyNumber = -1
       m_listStrHotKeysNames = HotKeysLanguageName
   End Sub
   Public ReadOnly Property HotKeys(Optional ByVal index As Integer = -1) As String
       Get
           Dim rv As Hot_Keys
           If index = -1 Then
               Return ""
           End If
           ' Takes the Hot_Keys member at position index, passes it through Val and returns the
           ' result as a string; an index outside 0..10 throws.
           Return Val([Enum].GetValues(rv.GetType)(index)).ToString
       End Get
   End Property
   Public ReadOnly Property HotKeyName(Optional ByVal index As Integer = -1) As String
       Get
           If index <> -1 Then
               ' Indexes the list given to the constructor, so it must hold at least index+1
               ' names.
               Return m_listStrHotKeysNames(index)
           End If
           Return ""
       End Get
   End Property
   ''' <summary>
   ''' Advances round-robin: with 3 entries and current 2 the index wraps to 0. An empty list stops
   ''' the timer and leaves the index unchanged.
   ''' </summary>
   Private Sub SetNextHotKeyTable()
       If m_intCurrentHotKeyIndex < m_listHotKeysPreference.Count - 1 Then
           m_intCurrentHotKeyIndex += 1
       Else
           If (m_listHotKeysPreference.Count >= 1) Then
               m_intCurrentHotKeyIndex = 0
           Else
               m_timer.Stop()
           End If
       End If
   End Sub
   Private Function TableNotExist(ByVal HotKeyTableName As String, ByVal HouseID As Integer, ByVal HotKeyNumber As Byte) As Boolean
       Return Not (HotKeyTableExist(HotKeyTableName, HouseID, HotKeyNumber))
   End Function
   ''' <summary>
   ''' Linear search matching name (via ToString), house and number. It returns the first match or
   ''' -1 and logs either outcome.
   ''' </summary>
   Private Function TableIndex(ByVal HotKeyTableName As String, ByVal HouseID As Integer, ByVal HotKeyNumber As Byte) As Integer
       Dim iCount As Integer = 0
       For iCount = 0 To m_listHotKeysPreference.Count - 1 Step 1
           If (m_listHotKeysPreference(iCount).m_objTable.ToString = HotKeyTableName And m_listHotKeysPreference(iCount).m_intHouseID = HouseID And m_listHotKeysPreference(iCount).m_intHotKeyNumber = HotKeyNumber) Then
               ' Hot key found
               WriteLoggerFile("", "", 0, 0, "Hot key(" + HotKeyTableName + ",number:" + CStr(HotKeyNumber) + ",for house:" + CStr(HouseID) + ") Index is " + CInt(iCount).ToString, , , , , , False)
               Return iCount
           End If
       Next iCount
       WriteLoggerFile("clsHotKeyManager", "TableIndex", 0, 0, "Hot key(" + HotKeyTableName + ",number:" + CStr(HotKeyNumber) + ",for house:" + CStr(HouseID) + ") NOT FOUND!", , , , , , False)
       Return -1
   End Function
   ''' <summary>
   ''' Applies the pending removal, clears the slot, raises HotKeyRemoved with the removed entry's
   ''' number and house, and keeps the current index aligned with the shrunken list. There is no
   ''' explicit Return, so the Boolean result is always False.
   ''' </summary>
   Private Function RemoveHotKey() As Boolean
       Dim index As Integer
       Try
           WriteLoggerFile("clsHotKeyManager", "RemoveHotKey", 0, 0, "Hot key to remove --> Number:" + CInt(m_objHotKeyToClosePreference.m_intHotKeyNumber).ToString + ", " + "HouseID:" + CInt(m_objHotKeyToClosePreference.m_intHouseID).ToString, , , , , , False)
           index = TableIndex(CStr(m_objHotKeyToClosePreference.m_objTable), m_objHotKeyToClosePreference.m_intHouseID, CByte(m_objHotKeyToClosePreference.m_intHotKeyNumber))
           m_objHotKeyToClosePreference.m_intHotKeyNumber = -1
           If index > -1 Then
               Dim hotKey As HotKeyTablePreference = m_listHotKeysPreference(index)
               m_listHotKeysPreference.RemoveAt(index)
               RaiseHotKeyEvent(HotKeysEvents.HotKeyRemoved, hotKey.m_intHotKeyNumber, hotKey.m_intHouseID)
               ' Moves back one so SetNextHotKeyTable's increment lands on the entry that shifted
               ' into the freed slot. For example, with 3 entries, removing index 1 while current
               ' is 1 gives 0, and the next step is 1, the former index 2.
               If index <= m_intCurrentHotKeyIndex Then
                   m_intCurrentHotKeyIndex -= 1
               End If
           End If

       Catch ex As Exception
           WriteErrorToFile("clsHotKeyManager", "RemoveHotKey", 0, 0, ex.ToString())
       End Try
       ' Runs even after an exception. An empty list ends the session: IDLE keeps the tick from
       ' restarting the timer, and -1 lets the next AddTableToList start a new session.
       If m_listHotKeysPreference.Count = 0 Then
           WriteLoggerFile("clsHotKeyManager", "RemoveHotKey", 0, 0, "Hot key index:" + CInt(index).ToString + " was the last existing hotkey.")
           m_HotKeyTableState = HotKeysStatus.IDLE
           m_intCurrentHotKeyIndex = -1
           m_objHotKeyToClosePreference.m_intHotKeyNumber = -1
       End If
   End Function
   ''' <summary>
   ''' Removal is deferred to this point so that it never happens during a read; the result is not
   ''' set and stays False.
   ''' </summary>
   Private Function CheckIfHotKeyClosed() As Boolean
       If Not (m_objHotKeyToClosePreference.m_intHotKeyNumber = -1) Then
           ' Not free --> need to check if the hot key was wanted to be removed
           RemoveHotKey()
       End If
   End Function
   Private Sub AddTableToList(ByVal HotKeyTable As cTable, ByVal HouseID As Integer, ByVal HotKeyNumber As Byte)
       Dim hotKeyPref As HotKeyTablePreference
       hotKeyPref.m_intHouseID = HouseID
       hotKeyPref.m_objTable = HotKeyTable
       hotKeyPref.m_intHotKeyNumber = HotKeyNumber
       m_listHotKeysPreference.Add(hotKeyPref)
       WriteLoggerFile("clsHotKeyManager", "AddTableToList", 0, 0, "Add Hotkey: " + HotKeyTable.ToString + "," + CStr(HotKeyNumber) + "," + CStr(HouseID))
       ' The first entry after an empty list starts a session at index 0 and starts the timer;
       ' later additions join the running cycle.
       If m_intCurrentHotKeyIndex = -1 Then
           WriteLoggerFile("clsHotKeyManager", "AddTableToList", 0, 0, "START NEW SESSION OF HOT KEYS!!!")
           m_intCurrentHotKeyIndex = 0
           m_timer.Start()
       End If
       ' Only an idle manager is kicked into START_READ; a read already in progress keeps its
       ' state.
       If m_HotKeyTableState = HotKeysStatus.IDLE Then
           m_HotKeyTableState = HotKeysStatus.START_READ
       End If
   End Sub
   Private Sub m_timer_Tick(sender As Object, e As EventArgs) Handles m_timer.Tick
       ' The timer is stopped on entry and restarted only by branches that want another tick, so
       ' IDLE and an emptied list leave it stopped.
       m_timer.Stop()
       WriteLoggerFile("clsHotKeyManager", "m_timer_Tick", 0, 0, "Current State:" + m_HotKeyTableState.ToString)
       Select Case m_HotKeyTableState
           Case HotKeysStatus.IDLE
           Case HotKeysStatus.START_READ
               ' Start reading the current hot key
               ' First start the reading thread

               m_HotKeyReadingThread = Nothing
               ' A fresh thread is needed for each read because a started thread cannot be
               ' restarted.
               m_HotKeyReadingThread = New Threading.Thread(AddressOf ReadHotKey)
               m_HotKeyReadingThread.IsBackground = True
               m_HotKeyReadingThread.Start()
               ' then start timer
               m_HotKeyTableState = HotKeysStatus.READING
               m_timer.Start()
           Case HotKeysStatus.READ_DONE
               ' Reads the entry the thread just processed; removal has not happened yet, so
               ' m_intCurrentHotKeyIndex is still valid here.
               Dim hotKeyPref As HotKeyTablePreference = m_listHotKeysPreference(m_intCurrentHotKeyIndex)
               WriteLoggerFile("clsHotKeyManager", "m_timer_Tick", 0, 0, "index:" + CInt(m_intCurrentHotKeyIndex).ToString + ", name:" + hotKeyPref.m_objTable.ToString + ", number: " + CInt(hotKeyPref.m_intHotKeyNumber).ToString + ", house:" + CInt(hotKeyPref.m_intHouseID).ToString)
               RaiseHotKeyEvent(HotKeysEvents.CompleteReadOK, hotKeyPref.m_intHotKeyNumber, hotKeyPref.m_intHouseID)
               CheckIfHotKeyClosed()
               ' IDLE here means CheckIfHotKeyClosed removed the last entry, so the cycle ends
               ' without advancing.
               If Not (m_HotKeyTableState = HotKeysStatus.IDLE) Then
                   SetNextHotKeyTable()
                   m_HotKeyTableState = HotKeysStatus.START_READ
                   m_timer.Start()
               End If
           Case HotKeysStatus.READ_FAILED
               Dim hotKeyPref As HotKeyTablePreference = m_listHotKeysPreference(m_intCurrentHotKeyIndex)
               WriteLoggerFile("clsHotKeyManager", "m_timer_Tick", 0, 0, "index:" + CInt(m_intCurrentHotKeyIndex).ToString + ", name:" + hotKeyPref.m_objTable.ToString + ", number: " + CInt(hotKeyPref.m_intHotKeyNumber).ToString + ", house:" + CInt(hotKeyPref.m_intHouseID).ToString)
               RaiseHotKeyEvent(HotKeysEvents.CompleteReadFailed, hotKeyPref.m_intHotKeyNumber, hotKeyPref.m_intHouseID)
               If Not (m_HotKeyTableState = HotKeysStatus.IDLE) Then
                   CheckIfHotKeyClosed()
                   ' Queues the failed entry for removal and removes it at once. The preceding
                   ' CheckIfHotKeyClosed first applies any earlier request so that it is not
                   ' overwritten.
                   RemoveHotKeyTable(hotKeyPref.m_objTable.ToString, hotKeyPref.m_intHouseID, hotKeyPref.m_intHotKeyNumber)
                   RemoveHotKey()
                   SetNextHotKeyTable()
                   ' After a failure removes the last entry, the state is reset to IDLE and the
                   ' timer stays stopped.
                   If m_listHotKeysPreference.Count > 0 Then
                       m_HotKeyTableState = HotKeysStatus.START_READ
                       m_timer.Start()
                   Else
                       m_HotKeyTableState = HotKeysStatus.IDLE
                   End If
               End If
           Case HotKeysStatus.READING
               m_timer.Start()
       End Select
   End Sub
   Private Sub ReadHotKey()
       SyncLock (_SyncLockObj)
           ' Uses the index as it stands when the thread starts; the tick only polls while READING
           ' and does not change the index.
           Dim hotKeyPref As HotKeyTablePreference = m_listHotKeysPreference(m_intCurrentHotKeyIndex)
           If hotKeyPref.m_objTable.ReadData(hotKeyPref.m_intHouseID, 0, 0) Then
               ' Hot key table read was ok
               If (Not (m_objHotKeyToClosePreference.m_intHotKeyNumber = -1)) Then
                   ' table was closed during the read
                   m_HotKeyTableState = HotKeysStatus.READ_DONE
                   Return
               End If
               If hotKeyPref.m_objTable.ReadRelatedTables Then
                   If (Not (m_objHotKeyToClosePreference.m_intHotKeyNumber = -1)) Then
                       ' table was closed during the read
                       m_HotKeyTableState = HotKeysStatus.READ_DONE
                       Return
                   End If
                   ' Copying and SetRowsAndColsNum run before READ_DONE is set, so the tick sees
                   ' the new state only after the data is in place.
                   hotKeyPref.m_objTable.CopyData(DataDirection.FromTableToCollection)
                   hotKeyPref.m_objTable.SetRowsAndColsNum()
                   m_HotKeyTableState = HotKeysStatus.READ_DONE
               Else
                   m_HotKeyTableState = HotKeysStatus.READ_FAILED
               End If
           Else
               ' Hot key table read failed
               m_HotKeyTableState = HotKeysStatus.READ_FAILED
           End If
       End SyncLock
   End Sub
   ''' <summary>
   ''' Every handler registered for the event gets the same array instance: element 0 is the hot key
   ''' number and element 1 is the house ID.
   ''' </summary>
   Protected Sub RaiseHotKeyEvent(ByVal HotKeyEvent As Integer, ByVal HotKeyNumber As Integer, ByVal HouseID As Integer)
       Dim iDataArray() As Integer = New Integer() {HotKeyNumber, HouseID}
       For Each HotKeyActions As RegisterdActionsHandlers In m_listEventsHandlers
           If (CInt(HotKeyActions.EventRequested) = HotKeyEvent) Then
               HotKeyActions.EventsHandler.Invoke(iDataArray)
           End If
       Next
   End Sub
   Public Function AddHotKeyTable(ByVal HotKeyTable As cTable, ByVal HouseID As Integer, ByVal HotKeyNumber As Byte) As Boolean

       ' The key is ToString, house and number; a duplicate is rejected with False and the list is
       ' left unchanged.
       If (HotKeyTableExist(HotKeyTable.ToString, HouseID, HotKeyNumber)) Then
           Return False
       Else
           AddTableToList(HotKeyTable, HouseID, HotKeyNumber)
           Return True
       End If
   End Function

   ''' <summary>
   ''' Only records the request; the timer applies it after the current read completes. The Boolean
   ''' result is never assigned, so callers get False.
   ''' </summary>
   Public Function RemoveHotKeyTable(ByVal HotKeyTableName As String, ByVal HouseID As Integer, ByVal HotKeyNumber As Byte) As Boolean
       m_objHotKeyToClosePreference = New HotKeyTablePreference
       m_objHotKeyToClosePreference.m_objTable = HotKeyTableName
       m_objHotKeyToClosePreference.m_intHotKeyNumber = HotKeyNumber
       m_objHotKeyToClosePreference.m_intHouseID = HouseID
       WriteLoggerFile("clsHotKeyManager", "RemoveHotKeyTable", 0, 0, "Request to remove hot key: name:" + HotKeyTableName + ", number: " + CInt(HotKeyNumber).ToString + ", house:" + CInt(HouseID).ToString)
   End Function

   Public Function HotKeyTableExist(ByVal HotKeyTableName As String, ByVal HouseID As Integer, ByVal HotKeyNumber As Byte) As Boolean
       Dim index As Integer = TableIndex(HotKeyTableName, HouseID, HotKeyNumber)
       If (index > -1) Then
           Return True
       End If
       Return False
   End Function

   Public Sub RegisterForReadCompleteOKAction(ByVal ConsumerActionHandler As Action(Of Integer()))
       ' The limit of three counts handlers of every kind together. For example, three
       ' CompleteReadOK handlers cause any later registration, of any event, to be silently
       ' ignored.
       If m_listEventsHandlers.Count = 3 Then
           Return
       End If
       Dim Hotkey As RegisterdActionsHandlers = Nothing
       Hotkey.EventRequested = HotKeysEvents.CompleteReadOK
       Hotkey.EventsHandler = ConsumerActionHandler
       m_listEventsHandlers.Add(Hotkey)
   End Sub
   Public Sub RegisterForReadFailedAction(ByVal ConsumerActionHandler As Action(Of Integer()))
       If m_listEventsHandlers.Count = 3 Then
           Return
       End If
       Dim Hotkey As RegisterdActionsHandlers = Nothing
       Hotkey.EventRequested = HotKeysEvents.CompleteReadFailed
       Hotkey.EventsHandler = ConsumerActionHandler
       m_listEventsHandlers.Add(Hotkey)
   End Sub
   Public Sub RegisterForHotKeyRemoved(ByVal ConsumerActionHandler As Action(Of Integer()))
       If m_listEventsHandlers.Count = 3 Then
           Return
       End If
       Dim Hotkey As RegisterdActionsHandlers = Nothing
       Hotkey.EventRequested = HotKeysEvents.HotKeyRemoved
       Hotkey.EventsHandler = ConsumerActionHandler
       m_listEventsHandlers.Add(Hotkey)
   End Sub
End Class
