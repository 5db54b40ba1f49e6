' Describes one selectable history item and turns its raw controller value into display text.
' SetDivider picks the scale and the not-available marker from the item's group, and SetConvertor
' sets an optional converter; the Value setter uses whatever divider and converter are in force
' when it runs, then rounds feed and water to whole numbers.
Imports DalnoMex
Imports SolnoLio

Public Structure HistoryViewItemsDefinition_Struct
    Public ItemSelected As YES_NO
    Public ItemType As HISTORY_VIEW_ITEMS
    Public ItemLanguageName As String
    Public ItemName As String
    Public ItemTypeGroup As HISTORY_VIEW_ITEMS_GROUP

    Private Divider As Object
    Private Convertor As ValueConvertor
    Private itemValue As Object
    Private NAValue As Integer


    ''' <summary>
    ''' Because this is a structure, calling it on a copy leaves the stored item without the
    ''' converter.
    ''' </summary>
    Public Sub SetConvertor(ByVal PointerToConvertor As ValueConvertor)
        Convertor = PointerToConvertor
    End Sub

    ''' <summary>
    ''' Groups that don't set NAValue keep its current value, 0 for a new structure, so for LEVEL
    ''' and the other groups a raw 0 shows as --- unless the item is growth day or history time.
    ''' </summary>
    Public Sub SetDivider()
        Select Case Me.ItemTypeGroup
            Case HISTORY_VIEW_ITEMS_GROUP.FEED
                Divider = 100.0
                NAValue = 10000
            Case HISTORY_VIEW_ITEMS_GROUP.LEVEL
                Divider = 10.0
            Case HISTORY_VIEW_ITEMS_GROUP.WATER, HISTORY_VIEW_ITEMS_GROUP.TEMP
                Divider = 10
                NAValue = -1
            Case Else
                Divider = 1
        End Select
    End Sub

    Public Property Value() As Object
        Get
            Return itemValue
        End Get
        Set(ByVal received As Object)
            ' Example for FEED with no converter: raw 10000 gives ---, and raw 1234 gives 12.34,
            ' which rounds to "12"; growth day and history time values are never replaced.
            If received = Me.NAValue And (Me.ItemType <> HISTORY_VIEW_ITEMS.GROWTH_DAY And Me.ItemType <> HISTORY_VIEW_ITEMS.HISTORY_TIME) Then 'Special value in Controller which indicates that the value isn't relevant in this specific record
                itemValue = "---"
            Else
                If Convertor Is Nothing Then
                    ' The / operator always does floating division in VB, so even the integer
                    ' Divider 10 gives 253 / 10 = 25.3.
                    itemValue = received / Divider
                Else
                    itemValue = Convertor(received / Divider)
                End If
                If ItemTypeGroup = HISTORY_VIEW_ITEMS_GROUP.FEED Or ItemTypeGroup = HISTORY_VIEW_ITEMS_GROUP.WATER Then
                    itemValue = Val(itemValue).ToString("0")
                End If
            End If
        End Set
    End Property

End Structure
