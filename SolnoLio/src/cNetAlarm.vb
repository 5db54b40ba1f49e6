' Decodes a packed alarm record. Alarm_Info carries the alarm count in bits 8 to 15 and one
' present or gone bit per alarm in its low bits. Each Alarm entry carries a code in its low byte
' and an attribute in its high byte. Code and attribute lookups take a zero-based index, while
' status and text lookups take a one-based index. SetAlarmID combines the three into
' "code#status#attribute" keys in AlarmsIDs, which AlarmExist(String) searches. AlarmString builds
' display text from LangCollection entries.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Xml.XPath
Imports DalnoMex

''' <summary>
''' Net Alarm Table
''' </summary>
Public Class cNetAlarm

    Public Alarm_Info As Short
    Public LangCollection As MyCol
    Public AlarmsIDs As New List(Of String)
    Public Alarm As New List(Of Short)


    ''' <summary>
    ''' Clearing before adding makes both lists equal to the source's lists. LangCollection is
    ''' assigned rather than rebuilt.
    ''' </summary>
    Public Sub Copy(FromSrc As cNetAlarm)
        Me.Alarm.Clear()
        Me.AlarmsIDs.Clear()

        Me.Alarm.AddRange(FromSrc.Alarm)
        Me.Alarm_Info = FromSrc.Alarm_Info
        Me.LangCollection = FromSrc.LangCollection
        Me.AlarmsIDs.AddRange(FromSrc.AlarmsIDs)

    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="cNetAlarm" /> class.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub SetAlarmID()

        If Me.AlarmsIDs Is Nothing Then
            Me.AlarmsIDs = New List(Of String)
        End If
        Me.AlarmsIDs.Clear()
        ' Status uses x while code and attribute use x - 1, because AlarmStatus counts from 1. An
        ' alarm whose lookup throws, such as when Alarm holds fewer entries than AlarmCount, is
        ' skipped. A key that repeats is kept only once.
        For x As Int16 = 1 To Me.AlarmCount Step 1
            Try
                Dim al_txt As String = Me.AlarmCode(x - 1) & "#" & CInt(Me.AlarmStatus(x)).ToString & "#" & CInt(Me.AlarmAttribute(x - 1)).ToString
                If Me.AlarmsIDs.Contains(al_txt) = False Then
                    Me.AlarmsIDs.Add(al_txt)
                End If
            Catch ex As Exception

            End Try
        Next
    End Sub

    Public Function AlarmExist(AlarmID As String) As Boolean

        Return Me.AlarmsIDs.Contains(AlarmID)

    End Function
    Public Function AlarmExist(AlarmCode As Short) As Boolean

        ' Only the low byte is compared, so an entry of &H0212 matches code &H12 whatever its
        ' attribute.
        Return Me.Alarm.Exists(Function(a) (a And CShort(255)) = AlarmCode)

    End Function


    Public ReadOnly Property AlarmCount As Integer
        Get
            ' For example, an Alarm_Info of &H0305 gives a count of 3.
            Return (Me.Alarm_Info >> 8) And 255

        End Get
    End Property

    Default Public ReadOnly Property AlarmCode(index As Integer) As Integer
        Get

            Return Me.Alarm.Item(index) And CShort(255)

        End Get
    End Property

    Public ReadOnly Property AlarmCodeList As Short()
        Get
            If IsNothing(Me.Alarm) Then
                ' A missing or empty list yields the one-element array {1} rather than an empty
                ' array.
                Return New Short() {CShort(1)}
            ElseIf Me.Alarm.Count > 0 Then
                Dim KKK(Me.Alarm.Count - 1) As Short

                For JJ As Short = 0 To Me.Alarm.Count - 1 Step 1
                    KKK(JJ) = CShort((Me.Alarm.Item(JJ)) And CShort(255))
                Next JJ

                Return KKK

            Else
                Return New Short() {CShort(1)}
            End If
        End Get
    End Property

    Public ReadOnly Property AlarmAttribute(index As Integer) As Integer
        Get

            ' After the shift, And 255 keeps only the former high byte, so &H0212 gives an
            ' attribute of 2.
            Return CShort((Me.Alarm.Item(index) >> 8)) And 255

        End Get
    End Property

    Public ReadOnly Property AlarmStatus(index As Integer) As Alarm_Status
        Get
            Dim Status As Short = 0
            ' Bit index - 1 holds the status for that alarm. With &H0305, alarms 1 and 3 are EXIST
            ' and alarm 2 is GONE. Alarm 4 is Undefined because it lies beyond the count.
            Status = CShort((Me.Alarm_Info >> index - 1) And 1)
            If Me.AlarmCount >= index Then
                If Status = 0 Then
                    Return Alarm_Status.GONE
                Else
                    Return Alarm_Status.EXIST
                End If
            Else
                Return Alarm_Status.Undefined
            End If
        End Get
    End Property

    Public ReadOnly Property Global_Alarm_Status() As Alarm_Status
        Get
            If Me.AlarmCount = 0 Then
                Return Alarm_Status.Undefined
            Else
                ' Only bits 0 to 4 are tested, so status bits of alarms past the fifth do not
                ' change the overall result.
                If CShort(Me.Alarm_Info And 31) = CShort(0) Then
                    Return Alarm_Status.GONE
                Else
                    Return Alarm_Status.EXIST
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property AlarmString(index As Integer) As String
        Get
            Dim Pos As Integer = 0
            Dim txt As String = ""
            Dim out As String = ""
            If LangCollection Is Nothing Then
                Return ""
            Else
                txt = LangCollection.Item("Alarm_List_" & Me.AlarmCode(index - 1))

                ' The first # marks where the attribute goes. The text "Low # deg" with attribute
                ' 3 becomes "Low 3 deg", and with attribute 0 the # is just dropped.
                Pos = InStr(txt, "#")
                If Pos > 0 Then
                    out = Microsoft.VisualBasic.Strings.Left(txt, Pos - 1)
                    If Me.AlarmAttribute(index - 1) Then
                        out = out & Me.AlarmAttribute(index - 1)
                    End If
                    out = out & Microsoft.VisualBasic.Strings.Right(txt, Microsoft.VisualBasic.Strings.Len(txt) - Pos)
                    Return out
                Else
                    Return txt
                End If

            End If
        End Get
    End Property


End Class
