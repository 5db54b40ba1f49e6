' Provides shared data types: a controller identity record with field-by-field merging and
' level-based comparison, a multilingual text entry, and settings bundles for grid event handling
' and ventilation panel helpers. MyCol keeps items in a keyed Visual Basic Collection and keeps a
' second Collection of the same keys in the same order, so a position in one matches the other.
' Every method that adds, moves or removes an item must keep the two collections in step.
' LanguageCollection stores ControllerLanguage entries in that structure, and its default Item
' returns each entry's text for its displayed language. Setting DisplayLanguage rewrites every
' stored entry, because the entries are boxed structure copies and must be replaced rather than
' changed in place.
Imports System.Windows.Forms

''' <summary>
''' Identity and firmware version of one controller, merged by copy_exist_set and compared by
''' IsEqual. Because it is a Structure it is copied on assignment, so a method called on a copy,
''' such as a value returned by a property, leaves the original unchanged.
''' </summary>
Public Structure ControllerInfo
    Public ControllerID As Integer
    Public ControllerName As String
    Public ControllerType As String
    Public ControllerVersionMajor As Integer
    Public ControllerVersionMinor As Integer
    Public ControllerVersionRevision As Integer
    Public ControllerMemoryVersion As Integer
    ''' <summary>Other name of ControllerType (CyroTix uses it).</summary>
    Public ReadOnly Property strControllerType() As String
        Get
            Return ControllerType
        End Get
    End Property
    ''' <summary>
    '''  Sets the controller's default type to NONE since controllers from the 2014 release on should have a well defined type
    ''' Older versions should set a specific type or upgrade the controller manually
    ''' </summary>
    Public Sub initialize()
        ' ID and version fields keep their current values; only the name and type are reset.
        ControllerName = ""

        ControllerType = "NONE"

    End Sub
    ''' <summary>
    ''' Overwrites each field of this instance whose value in exist_set passes Has_valid_value,
    ''' passing 0 or an empty string as the third argument. ControllerMemoryVersion is not among the
    ''' copied fields and keeps its value.
    ''' </summary>
    Public Sub copy_exist_set(ByVal exist_set As DalnoMex.ControllerInfo)


        With exist_set

            If Has_valid_value(.ControllerID, Nothing, 0) Then
                Me.ControllerID = exist_set.ControllerID
            End If
            If Has_valid_value(.ControllerName, Nothing, "") Then
                Me.ControllerName = exist_set.ControllerName
            End If
            If Has_valid_value(.ControllerType, Nothing, "") Then
                Me.ControllerType = exist_set.ControllerType
            End If
            If Has_valid_value(.ControllerVersionMajor, Nothing, 0) Then
                Me.ControllerVersionMajor = exist_set.ControllerVersionMajor
            End If
            If Has_valid_value(.ControllerVersionMinor, Nothing, 0) Then
                Me.ControllerVersionMinor = exist_set.ControllerVersionMinor
            End If
            If Has_valid_value(.ControllerVersionRevision, Nothing, 0) Then
                Me.ControllerVersionRevision = exist_set.ControllerVersionRevision
            End If
        End With
    End Sub
    ''' <summary>
    ''' Every level except CheckIDOnly must first pass the ControllerType gate below, so CheckType
    ''' returns True exactly when the types match. Example with equal types, major 3 against 3 and
    ''' minor 1 against 2: CheckVersionMajorOnly returns True and CheckVersionMajorMinorOnly returns
    ''' False. ControllerName and ControllerMemoryVersion are never compared. A level without a Case
    ''' here returns True once the gate passes.
    ''' </summary>
    Public Function IsEqual(ByVal HouseData As ControllerInfo, Optional LevelOfCheck As ControllerInfoCheckLevel = ControllerInfoCheckLevel.CheckAll) As Boolean

        ' And evaluates both operands; with CheckIDOnly the types may differ and only the IDs
        ' decide.
        If Me.ControllerType <> HouseData.ControllerType And LevelOfCheck <> ControllerInfoCheckLevel.CheckIDOnly Then
            Return False
        End If
        Select Case LevelOfCheck
            ' CheckAll requires the type, ID, major, minor and revision to match.
            Case ControllerInfoCheckLevel.CheckAll
                If Not (CheckMajorAndMinorAndID(HouseData)) Then
                    Return False
                End If
                If Me.ControllerVersionRevision <> HouseData.ControllerVersionRevision Then
                    Return False
                End If
            Case ControllerInfoCheckLevel.CheckIDOnly
                Return CheckID(HouseData.ControllerID)
            Case ControllerInfoCheckLevel.CheckType
                If Me.ControllerType <> HouseData.ControllerType Then
                    Return False
                End If
            Case ControllerInfoCheckLevel.CheckVersionMajorOnly
                If Me.ControllerVersionMajor <> HouseData.ControllerVersionMajor Then
                    Return False
                End If
            Case ControllerInfoCheckLevel.CheckVersionMajorMinorOnly
                Return CheckMajorAndMinor(HouseData)
            Case ControllerInfoCheckLevel.CheckIDAndVersionMajor
                If Not (CheckID(HouseData.ControllerID)) Then
                    Return False
                End If
                If Me.ControllerVersionMajor <> HouseData.ControllerVersionMajor Then
                    Return False
                End If
            Case ControllerInfoCheckLevel.CheckIDMajorAndMinor
                If Not (CheckID(HouseData.ControllerID)) Then
                    Return False
                End If
                If Not (CheckMajorAndMinor(HouseData)) Then
                    Return False
                End If
        End Select
       
        Return True
    End Function

    Private Function CheckID(ByVal ControllerID As Integer) As Boolean
        If Me.ControllerID <> ControllerID Then
            Return False
        End If
        Return True
    End Function
    Private Function CheckMajorAndMinor(ByVal HouseData As ControllerInfo) As Boolean
        If Me.ControllerVersionMajor <> HouseData.ControllerVersionMajor Then
            Return False
        End If
        If Me.ControllerVersionMinor <> HouseData.ControllerVersionMinor Then
            Return False
        End If
        Return True
    End Function
    Private Function CheckMajorAndMinorAndID(ByVal HouseData As ControllerInfo) As Boolean
        If Me.ControllerID <> HouseData.ControllerID Then
            Return False
        End If
        If Not (CheckMajorAndMinor(HouseData)) Then
            Return False
        End If
        Return True
    End Function
End Structure

''' <summary>
''' One translatable entry. key is the Collection key it is stored under, KeyLanguagesStr holds its
''' texts indexed by Lang value, and DisplayedLanguage chooses which text LanguageCollection.Item
''' returns.
''' </summary>
Public Structure ControllerLanguage
    Public key As String
    Public DisplayedLanguage As Lang
    Public KeyLanguagesStr As List(Of String)

    ''' <summary>
    ''' A parameterless New ControllerLanguage leaves KeyLanguagesStr as Nothing. This constructor
    ''' creates the list that LanguageCollection.Item indexes into.
    ''' </summary>
    Public Sub New(ByVal DisplayedLanguage As Lang)
        Me.DisplayedLanguage = DisplayedLanguage
        Me.KeyLanguagesStr = New List(Of String)
    End Sub
End Structure

' Structure Defining Table Controls Events  
Public Structure TableGridEventsHandlerDefinition
    ''' <summary>
    '''         Grid Event to be handled  
    ''' </summary>    
    Public GridEvent As DataGridViewEvents
    ''' <summary>
    '''         Route to the Grid Event Handler Code from the calling Application
    ''' </summary>
    Public EventHandler As Action(Of Object)
    ''' <summary>
    '''     Indicates if need to generate Upper Level Action at all 
    ''' </summary>
    Public PerformActionInUpperLevel As Boolean
    ''' <summary>
    '''     Indicates the type of action to be performed in the UpperLevel
    ''' </summary>
    Public ActionToPerform As DalnoMex.ActionToPerformInUpperLevel
    ''' <summary>
    '''     The list of Columns linked to the ActionToPerform  
    ''' </summary>
    Public ActionColumns As List(Of Integer)
    ''' <summary>
    '''     The list of Rows linked to the ActionToPerform
    ''' </summary>
    Public ActionRows As List(Of Integer)
    Public ActionData As List(Of Object)
    ''' <param name="dummy">A fake parameter to enable implementing the completed constructor</param>
    Public Sub New(ByVal dummy As Byte)
        ' Default initialization of a Structure leaves these three lists as Nothing, so an
        ' instance that will be filled must be created with this constructor, using any byte
        ' value.
        Me.ActionColumns = New List(Of Integer)
        Me.ActionRows = New List(Of Integer)
        Me.ActionData = New List(Of Object)
    End Sub
End Structure

''' <summary>
''' Flags and texts for a ventilation panel's helpers; the per-cycle flags and texts are held in
''' lists.
''' </summary>
Public Structure VentPanelProperties
    Public ShowCycleHelpers As List(Of Boolean)
    Public ShowTunnelHelper, ShowNaturalHelper, ShowCapacityHelper, ShowInfoHelper As Boolean
    Public CycleHelperStrings As List(Of String)
    Public TunnelHelperString, CapacityHelperString, NaturalHelperString, InfoHelperString As String
    ''' <summary>
    ''' A plain New VentPanelProperties leaves both lists as Nothing and the strings as Nothing, not
    ''' "". This constructor gives empty lists and empty strings; the Integer value is ignored.
    ''' </summary>
    Public Sub New(ByVal dummy As Integer)
        Me.CycleHelperStrings = New List(Of String)
        Me.ShowCycleHelpers = New List(Of Boolean)
        Me.ShowTunnelHelper = False
        Me.ShowNaturalHelper = False
        Me.ShowCapacityHelper = False
        Me.ShowInfoHelper = False
        Me.TunnelHelperString = ""
        Me.CapacityHelperString = ""
        Me.NaturalHelperString = ""
        Me.InfoHelperString = ""
    End Sub
End Structure

''' <summary>
''' An ordered keyed store built on two 1-based Visual Basic Collections. Col holds the items, and
''' Key_Col holds each key stored under itself at the same position, which lets a position be mapped
''' back to its key. Collection keys match without regard to case.
''' </summary>
Public Class MyCol
    Protected Col As New Collection
    Dim Key_Col As New Collection
    Public langIndex As Lang
    ''' <summary>Other name of langIndex (AC2000Broiler and CyroTix use it).</summary>
    Public Property CurrentSelectedLanguage As Lang
        Get
            Return langIndex
        End Get
        Set(ByVal value As Lang)
            langIndex = value
        End Set
    End Property

    ''' <summary>The items by their keys (CyroTix reads key and value).</summary>
    Public ReadOnly Property TheCollection() As Dictionary(Of String, Object)
        Get
            ' Pairs Key_Col(i) with Col(i) and relies on both collections sharing their order. A
            ' new Dictionary is built on every read, so changes to it never reach the collection.
            Dim dicItems As New Dictionary(Of String, Object)
            For i As Integer = 1 To Col.Count
                dicItems(CStr(Key_Col(i))) = Col(i)
            Next
            Return dicItems
        End Get
    End Property

    Public Function Count() As Integer
        Return Col.Count
    End Function
    Public Function Remove(ByRef Key As String) As Boolean
        ' If the key is absent, Col.Remove raises an exception and nothing is returned. Otherwise
        ' the result is always True.
        Col.Remove(Key)
        Key_Col.Remove(Key)
        Return True
    End Function
    ''' <summary>
    ''' Adding a key that already exists removes the old entry first, so the new item goes to the
    ''' end of both collections. Example: keys A,B,C followed by Add(x,"A") gives B,C,A. update
    ''' keeps the position instead. On any exception the error is shown and logged, and False is
    ''' returned.
    ''' </summary>
    Public Function Add(ByRef Item As Object, ByRef Key As String) As Boolean
        Try
            If Col.Contains(Key) Then
                Col.Remove(Key)
                Key_Col.Remove(Key)
            End If
            Col.Add(Item, Key)
            Key_Col.Add(Key, Key)
            Return True
        Catch ex As Exception
            MessageBox.Show("{Add}Error in Language file !" & vbCrLf & "(key: " & Key & "  item: " & Item.ToString & ")", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            WriteErrorToFile("MyCol", "Add", 0, 0, "key: " & Key & "  item: " & Item.ToString & vbTab & ex.ToString, 0, False, "")
            Return False
        End Try


    End Function
    Public Function update(ByVal Item As Object, ByVal Key As String) As Boolean
        Try

            ' An existing key keeps its position in both collections; a new key is appended.
            If Col.Contains(Key) Then
                ' Trace with keys A,B,C. Updating B gives pos 2; after the removal Count is 2, so
                ' the item goes back before position 2 and the order is A,B,C. Updating C gives
                ' pos 3, which is greater than 2, so the item is appended. Key_Col needs no change
                ' because the key and its position stay the same.
                Dim pos As Integer = CInt(GetIndex(Key))
                Col.Remove(Key)
                If pos > Col.Count Then
                    Col.Add(Item, Key)
                Else
                    Col.Add(Item, Key, pos)
                End If
            Else
                Col.Add(Item, Key)
                Key_Col.Add(Key, Key)
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show("{Update}Error in Language file !" & vbCrLf & "(key: " & Key & "  item: " & Item.ToString & ")", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            WriteErrorToFile("MyCol", "update", 0, 0, "key: " & Key & "  item: " & Item.ToString & vbTab & ex.ToString, 0, False, "")
            ' The error is shown and logged, and the function still returns True.
            Return True
        End Try

    End Function
    ''' <summary>
    ''' Returns the raw stored object and bypasses LanguageCollection's Item overrides, so there it
    ''' returns the ControllerLanguage itself. A missing key gives "---", while Item(key) gives "".
    ''' </summary>
    Public Function GetItem(ByVal Key As String)
        Try
            Return Col.Item(Key)
        Catch ex As Exception
            Return "---"
        End Try
    End Function
    Public Sub RemoveAll()
        Dim index As Integer
        ' The loop bound is read once, so removing position 1 Count times empties both collections
        ' even though Count shrinks on each pass.
        For index = 1 To Col.Count
            Col.Remove(1)
            Key_Col.Remove(1)
        Next
    End Sub
    Public Function GetKey(ByVal key As String) As String
        ' Returns the key as it was stored, which can differ in case from the argument because
        ' Collection lookup ignores case. A missing key makes Item raise an exception.
        Return CStr(Key_Col.Item(key))
    End Function
    Public Function GetKey(ByVal index As Integer) As String
        ' Index 0 gives "". An index outside 1..Count makes Collection.Item raise an exception.
        If index = 0 Then Return ""
        Return CStr(Key_Col.Item(index))
    End Function
    ''' <summary>
    ''' Scans Key_Col with the = operator and returns the 1-based position as a string, or "-1" when
    ''' no key matches.
    ''' </summary>
    Public Function GetIndex(ByVal key As String) As String
        Dim index As Integer
        For index = 1 To Key_Col.Count
            If Key_Col.Item(index) = key Then Return CStr(index)
        Next
        Return CStr(-1)
    End Function

    ''' <summary>
    ''' index is set only when the key is found. Otherwise it keeps the caller's value, or -1 when
    ''' the argument is omitted.
    ''' </summary>
    Public Function Contains(ByVal key As String, Optional ByRef index As Integer = -1) As Boolean
        If Col.Contains(key) Then
            index = CInt(GetIndex(key))
        End If
        Return Col.Contains(key)
    End Function

    ''' <summary>
    ''' Index 0 gives "". Any other out-of-range index raises an exception from Col.Item.
    ''' </summary>
    Default Public Overridable ReadOnly Property Item(ByVal index As Integer) As Object
        Get
            If index = 0 Then Return ""
            Return Col.Item(index)
        End Get
    End Property
    ''' <summary>
    ''' A missing key gives "". The catch block logs any other lookup failure and also returns "".
    ''' </summary>
    Default Public Overridable ReadOnly Property Item(ByVal key As String) As Object
        Get
            Try
                If Not (Col.Contains(key)) Then Return ""
                Return Col.Item(key)
            Catch ex As Exception
                WriteErrorToFile("MyCol", "Item", 0, 0, "Searched Key:" & key & vbCrLf & ex.ToString, 0, False, "")
                Return ""
            End Try
        End Get
    End Property
End Class

''' <summary>
''' Language-text store: the default Item returns a display string instead of the stored
''' ControllerLanguage.
''' </summary>
Public Class LanguageCollection
    Inherits MyCol

    'Inherited from MyCol -> Add, Count, Item, Remove
    Private m_enumDisplayLanguage As Lang
    Public Property DisplayLanguage() As Lang
        Get
            Return m_enumDisplayLanguage
        End Get
        Set(ByVal Value As Lang)
            ' The new value is stored first and then copied into every entry, so later entries
            ' also follow it.
            m_enumDisplayLanguage = Value
            Dim index As Integer
            Dim tmpStruct As New ControllerLanguage
            Dim MyKeyNode As ControllerLanguage
            For index = 1 To Col.Count
                ' CType unboxes a copy of the stored structure, so editing the copy changes
                ' nothing in Col until the copy is put back under its own key.
                MyKeyNode = CType(Col.Item(index), ControllerLanguage)
                tmpStruct = MyKeyNode
                tmpStruct.DisplayedLanguage = m_enumDisplayLanguage
                Col.Remove(index)
                If index > Col.Count Then
                    Col.Add(tmpStruct, tmpStruct.key)
                Else
                    ' Re-adds the copy under its own key with Before:=index to aim at its old
                    ' position. The last entry is appended instead.
                    Col.Add(tmpStruct, tmpStruct.key, index)
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Uses DisplayedLanguage as an index into the zero-based KeyLanguagesStr. When that text is
    ''' empty, the text at position 1 is returned. Both positions must exist, or List.Item raises an
    ''' exception that nothing here catches. Example: with DisplayedLanguage converting to 2 and
    ''' texts "a","b","", the result is "b".
    ''' </summary>
    Default Public Overrides ReadOnly Property Item(ByVal index As Integer) As Object
        Get
            If index = 0 Then Return ""
            Dim MyKeyNode As ControllerLanguage, tmpStruct As New ControllerLanguage
            MyKeyNode = CType(Col.Item(index), ControllerLanguage)
            If MyKeyNode.KeyLanguagesStr.Item(MyKeyNode.DisplayedLanguage) = "" Then
                Return MyKeyNode.KeyLanguagesStr.Item(1) 'Default
            Else
                Return MyKeyNode.KeyLanguagesStr.Item(MyKeyNode.DisplayedLanguage)
            End If
        End Get
    End Property
    Default Public Overrides ReadOnly Property Item(ByVal key As String) As Object
        Get
            Dim MyKeyNode As ControllerLanguage, tmpStruct As New ControllerLanguage
            Try
                ' A missing key, a Nothing list or an index out of range raises an exception here.
                ' The catch block logs it under MyCol and returns "".
                MyKeyNode = CType(Col.Item(key), ControllerLanguage)
                If MyKeyNode.KeyLanguagesStr.Item(MyKeyNode.DisplayedLanguage) = "" Then
                    Return MyKeyNode.KeyLanguagesStr.Item(1) 'Default
                Else
                    Return MyKeyNode.KeyLanguagesStr.Item(MyKeyNode.DisplayedLanguage)
                End If
            Catch ex As Exception
                WriteErrorToFile("MyCol", "Item", 0, 0, "Searched Key:" & key & vbCrLf & ex.ToString, 0, False, "")
                Return ""
            End Try
           
        End Get
    End Property
End Class
