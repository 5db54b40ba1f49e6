' Normalizes a typed time entry to HH:mm text, or falls back to the previous value with a warning.
' Check_Time removes one colon, then sorts the remaining digits by length into minutes-only, HH+M
' or HH+MM forms. It range-checks hours 0–23 and minutes 0–59. The result is written back through
' the ByRef Value and also returned.
Option Strict Off
Option Explicit On

Imports System.Management
Imports Microsoft.VisualBasic.FileIO
Imports System.Runtime.InteropServices

Partial Public Class Utilities


    Public Shared Function Check_Time(ByRef Value As Object, ByRef OldValue As Object, Optional ByVal ErrorMessage As String = "Value must be in range 00:00 ... 23:59") As Object


        Dim bError As Boolean

        ' Any conversion failure below, such as Convert.ToInt32 on text it cannot parse, jumps to
        ' MyErrorHandler, which restores OldValue.
        On Error GoTo MyErrorHandler

        If Left(CStr(Value), 1) = "-" Then
            Value = OldValue
            Return Value
        End If

        Dim Index As Integer
        Dim ValueWithoutColon As String
        ' Only the first colon is removed, so "12:30" becomes "1230" before the length dispatch.
        Index = InStr(CStr(Value), ":")
        If Index > 0 Then
            ValueWithoutColon = Mid(CStr(Value), 1, Index - 1)
            ValueWithoutColon = ValueWithoutColon & Mid(CStr(Value), Index + 1)
            Value = ValueWithoutColon
        End If
        If Not IsNumeric(Value) And Value <> ":" Then
            Value = OldValue
            Return Value
        End If

        Dim Hours1, Minutes1 As Object
        ' Dispatch is on digit count. One or two digits are minutes, e.g. "5" gives "00:05". Three
        ' digits read as HH then M, so "123" gives "12:03" while "930" fails the hour check.
        Select Case Len(Value)
            Case 1
                Value = "00" & ":" & String.Format("{0:00}", Convert.ToInt32(Value))
            Case 2
                ' With Option Strict Off the string is compared numerically. A failed check sets
                ' bError, and the final block then restores OldValue whatever was formatted here.
                If Value > 59 Then
                    Value = OldValue
                    bError = True
                End If
                Value = "00" & ":" & String.Format("{0:00}", Convert.ToInt32(Value))
            Case 3
                Hours1 = Left(CStr(Value), 2)
                Minutes1 = Right(CStr(Value), 1)
                If Hours1 > 23 Then
                    Hours1 = OldValue
                    bError = True
                End If
                If Minutes1 > 9 Then
                    Minutes1 = OldValue
                    bError = True
                End If
                Value = String.Format("{0:00}", Convert.ToInt32(Hours1)) & ":" & String.Format("{0:00}", Convert.ToInt32(Minutes1))
            Case 4
                If Mid(CStr(Value), 3, 1) = ":" Then
                    Hours1 = Left(CStr(Value), 2)
                    Minutes1 = Right(CStr(Value), 1)
                Else
                    ' E.g. "1230" splits into "12" and "30", giving "12:30".
                    Hours1 = Left(CStr(Value), 2)
                    Minutes1 = Right(CStr(Value), 2)
                End If
                If Hours1 > 23 Then
                    Hours1 = "00"
                    bError = True
                End If
                If Minutes1 > 59 Then
                    Minutes1 = "00"
                    bError = True
                End If
                Value = String.Format("{0:00}", Convert.ToInt32(Hours1)) & ":" & String.Format("{0:00}", Convert.ToInt32(Minutes1))
            Case 5
                If Mid(CStr(Value), 3, 1) = ":" Then
                    Hours1 = Left(CStr(Value), 2)
                    Minutes1 = Right(CStr(Value), 2)
                Else
                    Value = OldValue
                    MsgBox(ErrorMessage)
                    Return Value
                End If
                If Hours1 > 23 Then
                    Hours1 = "00"
                    bError = True
                End If
                If Minutes1 > 59 Then
                    Minutes1 = "00"
                    bError = True
                End If
                Value = String.Format("{0:00}", Convert.ToInt32(Hours1)) & ":" & String.Format("{0:00}", Convert.ToInt32(Minutes1))
            ' Lengths above five are rejected.
            Case Else
                bError = True
        End Select
        ' Errors are reported once, after formatting, so each range failure ends with OldValue and
        ' an exclamation box.
        If bError Then
            Value = OldValue
            MessageBox.Show(ErrorMessage, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        Return Value

MyErrorHandler:
        Value = OldValue
        MessageBox.Show(ErrorMessage)
        Return Value
    End Function

End Class
