' Normalizes a time typed as digits, with or without colons, into the text form HH:MM:SS, and
' reads the local clock as milliseconds since midnight or as readable text. The checker chooses
' how to split the input by its character count, rebuilds the string, and writes the result back
' through its ByRef argument as well as returning it. Any rejected input restores the caller's
' previous value and shows a warning.
Imports TeldaRo
Imports System.Management
Imports System.Windows.Forms

Partial Public Class Utilities

#Region "Time and Date functions"

    ''' <summary>
    ''' Value and OldValue are both ByRef, so the caller's Value is overwritten with the normalized
    ''' text, or with OldValue when the input is rejected. Fields are compared to numbers through
    ''' late binding, so a non-digit character makes the comparison or CInt throw and jumps to FINI.
    ''' </summary>
    Public Shared Function Check_Time_HH_MM_SS(ByRef Value As Object, ByRef OldValue As Object) As Object
        Dim Err As String = "Value must be in range 00:00:00 ... 23:59:59"
        Dim ParamerError As Boolean
        Dim Hr, Min, Sec As Object
        On Error GoTo FINI

        ' The length decides where the fields split: "7" becomes 00:00:07, "125" becomes 00:12:05,
        ' "1234" becomes 00:12:34, "12345" becomes 01:23:45, and "235959" becomes 23:59:59.
        Select Case Len(Value)
            Case 1
                Value = "00:00:" & String.Format("{0:00}", CInt(Value))
            Case 2 'SS
                If InStr(Value, ":") Then
                    ParamerError = True
                Else
                    If Value > 59 Then
                        Value = OldValue
                        ParamerError = True
                    End If
                    Value = "00:00:" & String.Format("{0:00}", CInt(Value))
                End If
            Case 3
                ' Three or four digits are read as minutes then seconds, so Hr holds the minutes
                ' and Min holds the seconds in these branches, and the hour is always 00.
                If InStr(Value, ":") Then
                    ParamerError = True
                Else
                    Hr = Left(Value, 2)
                    Min = Right(Value, 1)
                    If Hr > 59 Then
                        Hr = OldValue
                        ParamerError = True
                    End If
                    If Min > 9 Then
                        Min = OldValue
                        ParamerError = True
                    End If
                    Value = "00:" & String.Format("{0:00}", CInt(Hr)) & ":" & String.Format("{0:00}", CInt(Min))
                End If
            Case 4
                If InStr(Value, ":") Then
                    ParamerError = True
                Else
                    Hr = Left(Value, 2)
                    Min = Right(Value, 2)
                    If Hr > 59 Then
                        Hr = OldValue
                        ParamerError = True
                    End If
                    If Min > 59 Then
                        Min = OldValue
                        ParamerError = True
                    End If
                    Value = "00:" & String.Format("{0:00}", CInt(Hr)) & ":" & String.Format("{0:00}", CInt(Min))
                End If
            Case 5
                ' InStr returns the position of the first colon and is combined bitwise with the
                ' Boolean from Mid, so the branch runs when a colon sits at position 3, as in
                ' "12:34", which becomes 00:12:34.
                If InStr(Value, ":") And Mid(Value, 3, 1) = ":" Then
                    Hr = Left(Value, 2)
                    Min = Right(Value, 2)
                    If Hr > 59 Then
                        Hr = "00"
                        ParamerError = True
                    End If
                    If Min > 59 Then
                        Min = "00"
                        ParamerError = True
                    End If
                    Value = "00:" & String.Format("{0:00}", CInt(Hr)) & ":" & String.Format("{0:00}", CInt(Min))
                Else
                    If InStr(Value, ":") Then
                        ParamerError = True
                    Else
                        ' Five digits without a colon give a one-digit hour. That hour is always
                        ' between 0 and 9, so only the minutes and seconds need a range check.
                        Hr = Left(Value, 1)
                        Min = Mid(Value, 2, 2)
                        Sec = Right(Value, 2)
                        If Min > 59 Then
                            Min = "00"
                            ParamerError = True
                        End If
                        If Sec > 59 Then
                            Sec = "00"
                            ParamerError = True
                        End If
                        Value = String.Format("{0:00}", CInt(Hr)) & ":" & String.Format("{0:00}", CInt(Min)) & ":" & String.Format("{0:00}", CInt(Sec))
                    End If
                End If
            Case 6
                If InStr(Value, ":") Then
                    ParamerError = True
                Else
                    Hr = Left(Value, 2)
                    Min = Mid(Value, 3, 2)
                    Sec = Right(Value, 2)
                    If Hr > 23 Then
                        Hr = "00"
                        ParamerError = True
                    End If
                    If Min > 59 Then
                        Min = "00"
                        ParamerError = True
                    End If
                    If Sec > 59 Then
                        Sec = "00"
                        ParamerError = True
                    End If
                    Value = String.Format("{0:00}", CInt(Hr)) & ":" & String.Format("{0:00}", CInt(Min)) & ":" & String.Format("{0:00}", CInt(Sec))
                End If
            Case 7
                ' Handles H:MM:SS, padding the single hour digit, so "7:05:09" becomes 07:05:09.
                If InStr(Value, ":") And Mid(Value, 2, 1) = ":" Then ' H:MM:SS
                    Hr = Left(Value, 1)
                    Min = Mid(Value, 3, 2)
                    Sec = Right(Value, 2)
                    If Min > 59 Then
                        Min = "00"
                        ParamerError = True
                    End If
                    If Sec > 59 Then
                        Sec = "00"
                        ParamerError = True
                    End If
                    Value = String.Format("{0:00}", CInt(Hr)) & ":" & String.Format("{0:00}", CInt(Min)) & ":" & String.Format("{0:00}", CInt(Sec))
                Else
                    If InStr(Value, ":") Then
                        ParamerError = True
                    Else
                        Hr = Left(Value, 1)
                        Min = Mid(Value, 2, 2)
                        Sec = Right(Value, 2)
                        If Hr > 23 Then
                            Hr = "00"
                            ParamerError = True
                        End If
                        If Min > 59 Then
                            Min = "00"
                            ParamerError = True
                        End If
                        If Sec > 59 Then
                            Sec = "00"
                            ParamerError = True
                        End If
                        Value = String.Format("{0:00}", CInt(Hr)) & ":" & String.Format("{0:00}", CInt(Min)) & ":" & String.Format("{0:00}", CInt(Sec))
                    End If
                End If
            Case 8
                ' Only the exact HH:MM:SS layout, with colons at positions 3 and 6, is accepted at
                ' this length.
                If InStr(Value, ":") And Mid(Value, 3, 1) = ":" And Mid(Value, 6, 1) = ":" Then
                    Hr = Left(Value, 2)
                    Min = Mid(Value, 4, 2)
                    Sec = Right(Value, 2)
                    If Hr > 23 Then
                        Hr = "00"
                        ParamerError = True
                    End If
                    If Min > 59 Then
                        Min = "00"
                        ParamerError = True
                    End If
                    If Sec > 59 Then
                        Sec = "00"
                        ParamerError = True
                    End If
                    Value = String.Format("{0:00}", CInt(Hr)) & ":" & String.Format("{0:00}", CInt(Min)) & ":" & String.Format("{0:00}", CInt(Sec))
                Else
                    ParamerError = True
                End If

            Case Else
                ParamerError = True
        End Select

        ' Any flagged field discards the rebuilt string, including fields already reset to "00",
        ' and the caller's earlier value is restored.
        If ParamerError = True Then
            Value = OldValue
            MessageBox.Show(Err, "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' Returning here keeps the success path from falling into FINI, so that label runs only
        ' when a runtime error occurs.
        Return Value

FINI:
        ' This is the conversion-error path, and it uses MsgBox rather than the warning-icon
        ' MessageBox.
        Value = OldValue
        MsgBox(Err)
        Return Value
    End Function


    ''' <summary>
    ''' Returns milliseconds since local midnight, ranging from 0 to 86,399,999. For example,
    ''' 01:02:03.004 gives 4 + 3,000 + 120,000 + 3,600,000 = 3,723,004. The value restarts at
    ''' midnight, so a difference taken across midnight is negative.
    ''' </summary>
    Public Shared Function curr_time_in_mili() As Long
        Dim millisec As Integer
        ' Now is read only once, so all four fields come from the same instant.
        Dim t As Date = Now
        millisec = t.Millisecond
        Return millisec + (t.Second * 1000) + (t.Minute * 1000 * 60) + (t.Hour * 1000 * 60 * 60)
    End Function

    Public Shared Function curr_time_mili_resolution() As String
        Dim t As Date = Now
        ' The fields are not zero-padded and a colon separates the milliseconds, so 09:05:03.007
        ' prints as "9:5:3:7".
        Return CStr(t.Hour) & ":" & CStr(t.Minute) & ":" & CStr(t.Second) & ":" & CStr(t.Millisecond)
    End Function
#End Region

End Class
