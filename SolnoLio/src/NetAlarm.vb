' Holds an alarm snapshot for command 2, 12 bytes, and decodes it for callers. CopyData moves one
' info word and five alarm words between conv_buf and the alarms structure. The properties then
' unpack those words. In the info word, the high byte is the alarm count and the low bits are
' per-alarm status flags. Each alarm word packs a code in its low byte and an attribute in its
' high byte. The grid overrides are empty, so the data is used only through these properties.
Option Strict Off
Option Explicit On
Imports DalnoMex

Public Class NetAlarm
    Inherits cTable

    Private alarms As NetAlarm_Struct
    Private old_alarms As Integer

#Region "Properties"
    Public Property d() As NetAlarm_Struct
        Get

            d = alarms

        End Get
        Set(ByVal Value As NetAlarm_Struct)

            alarms = Value

        End Set
    End Property
    Public Property OldAlarms() As Integer
        Get

            OldAlarms = old_alarms

        End Get
        Set(ByVal Value As Integer)

            old_alarms = Value

        End Set
    End Property

    Public ReadOnly Property AlarmInfo() As Short

        Get
            Return alarms.Alarm_Info

        End Get

    End Property

    ''' <summary>
    ''' This index is one-based, so Alarm(1) reads Alarm(0). AlarmCode, AlarmAttribute and
    ''' AlarmString instead index the array from zero.
    ''' </summary>
    Default Public ReadOnly Property Alarm(ByVal index As Integer) As Short
        Get
            Return alarms.Alarm(index - 1)
        End Get
    End Property
    Public ReadOnly Property AlarmCount() As Integer
        Get
            ' This is the high byte of the info word; for example, &H0302 gives a count of 3.
            Return (AlarmInfo >> 8) And 255
        End Get


    End Property
    Public ReadOnly Property AlarmCode(ByVal index As Integer) As Integer
        Get
            Return alarms.Alarm(index) And 255
        End Get

    End Property

    ''' <summary>
    ''' For example, the alarm word &amp;H0507 gives code 7 from the low byte and attribute 5 from
    ''' the high byte.
    ''' </summary>
    Public ReadOnly Property AlarmAttribute(ByVal index As Integer) As Integer

        Get
            Return (alarms.Alarm(index) >> 8) And 255
        End Get
    End Property

    Public ReadOnly Property AlarmString(ByVal index As Integer) As String
        Get

            Dim attrib_place As Integer = 0
            Dim orig_string As String = ""
            Dim build_string As String = ""

            orig_string = Language("Alarm_List_" & AlarmCode(index))
            ' The first "#" in the language text is replaced by the attribute, so "Pump # fault"
            ' with attribute 5 gives "Pump 5 fault". A zero attribute simply drops the "#".
            attrib_place = InStr(orig_string, "#")
            If (attrib_place > 0) Then

                build_string = Left(orig_string, attrib_place - 1)
                If (AlarmAttribute(index) <> 0) Then
                    build_string = build_string & AlarmAttribute(index)
                End If
                build_string = build_string & Right(orig_string, Len(orig_string) - attrib_place)
                Return build_string
            Else
                Return orig_string
            End If
        End Get
    End Property

    Public ReadOnly Property AlarmStatus(ByVal index As Integer) As Alarm_Status
        Get

            Dim alarm_staus As Short = 0

            ' Shift binds tighter than And, so this reads bit (index-1) of the info word, wrapping
            ' after 16. For &H0302, index 1 reads bit 0 = 0 and gives Active, index 2 reads bit 1
            ' = 1 and gives NoActive, and index 4 is past the count of 3 and gives NoExist.
            alarm_staus = (AlarmInfo >> ((index - 1) And 15) And 1)
            If AlarmCount >= index Then
                If alarm_staus = 0 Then
                    Return Alarm_Status.Active
                Else
                    Return Alarm_Status.NoActive

                End If

            Else
                Return Alarm_Status.NoExist
            End If

        End Get
    End Property
    Public ReadOnly Property Global_Alarm_Status() As Alarm_Status
        Get

            If AlarmCount = 0 Then
                Return Alarm_Status.NoExist
            ElseIf ((AlarmInfo And 31) = 0) Then
                Return Alarm_Status.Active
            Else
                Return Alarm_Status.NoActive

            End If

        End Get
    End Property

    Public ReadOnly Property AlarmInReset(ByVal index As Integer) As Boolean
        Get

            ' This uses the same bit test as AlarmStatus but skips the count check. An index past
            ' AlarmCount can therefore still return True.
            If (AlarmInfo >> ((index - 1) And 15) And 1) = 0 Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property


#End Region


#Region "InitializeTable"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        ' The base initialization runs first, then the table settings. The 12 bytes fit the Short
        ' info word plus the five Short alarm words that CopyData converts.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_intTableCommandID = 2
        m_intTotalTableDataSize = 12
        m_enumTableVersion = TableVersion.Ver0

        alarms.Initialize()


    End Sub
#End Region
#Region "CopyData"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' offs starts at 1, so buffer index 0 is skipped. Both directions use the same order: the
        ' info word, then Alarm(0) to Alarm(4).
        Dim offs As Integer = 1
        Dim i As Integer

        Utilities.ElementConverter(conv_buf, alarms.Alarm_Info, data_direction, offs, IsBigEndian)

        For i = 0 To 4
            Utilities.ElementConverter(conv_buf, alarms.Alarm(i), data_direction, offs, IsBigEndian)
        Next

    End Sub
#End Region
#Region "PrepareGridForDisplay"
    ''' <summary>
    ''' No grid is built for this table. PrepareGridForDisplay returns False and the remaining
    ''' overrides do nothing.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

    End Function
#End Region
#Region "SetRowsAndColsNum"
    Public Overrides Sub SetRowsAndColsNum()

    End Sub

#End Region
#Region "ConvertDataFromStructureToDataTable"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)


    End Sub
#End Region
#Region "UpdateStruct"
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


    End Sub

#End Region
#Region "ValueValidation"
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)


    End Sub
#End Region

End Class
