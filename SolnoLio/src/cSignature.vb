' Reads three UInt32 signature values from the table's conversion buffer. Each value is kept both
' as a number and as text made by FromDosTimeFormatToTime with separators stripped. CopyData fills
' two parallel lists in read order. GetSignature and GetSignatureNumberPresentation index those
' lists by the integer value of a SignatureType. ResetSignatures prefills the string list so that
' the text for a specific SignatureType can be overwritten in place.
Imports System.Collections.Generic
Imports System.IO.MemoryMappedFiles
Imports System.Linq
Imports DalnoMex
Imports DalnoMex.Utilities

'''<summary>Generic Signature class</summary>
Public Class cSignature
    Inherits cEmptyTable

    Protected m_listStrSignature As List(Of String) = New List(Of String)
    Protected m_listIntSignature As List(Of UInt32) = New List(Of UInt32)
    Protected m_intSignatureValue As UInt32
    Protected m_intIndex As Integer
    Private m_strSignature As String = "EMPTY"
    Protected m_strArrayDateTimeCharReplacment As String(,) = {{":", ""}, {"\", ""}, {" ", "_"}}
    Protected m_boolLog As Boolean = False
    Sub New()
        MyBase.m_intTableCommandID = 4
        MyBase.m_intTotalTableDataSize = 12 '3 * 4 = 3 * UINT
        MyBase.m_enumTableVersion = TableVersion._1
    End Sub

    Default Public ReadOnly Property GetSignature(ByVal RequestedSignature As SignatureType) As String
        Get
            ' Before any read the list is empty and "EMPTY" is returned. After a read, the enum's
            ' integer value must be a valid list position.
            If m_listStrSignature.Count = 0 Then
                Return "EMPTY"
            Else
                Return m_listStrSignature.Item(CInt(RequestedSignature))
            End If

        End Get
    End Property
    Public ReadOnly Property GetSignatureNumberPresentation(ByVal RequestedSignature As SignatureType) As UInt32
        Get
            If m_listIntSignature.Count = 0 Then
                Return 0
            Else
                Return m_listIntSignature.Item(CInt(RequestedSignature))
            End If

        End Get
    End Property

    Public Property Log() As Boolean
        Get
            Return m_boolLog
        End Get
        Set(ByVal value As Boolean)
            m_boolLog = value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Each read moves m_intIndex forward and reuses m_intSignatureValue. That is why each
        ' value is converted before the next read overwrites it. Both lists are cleared here,
        ' so each call holds only the three entries it reads.
        m_listStrSignature.Clear()
        m_listIntSignature.Clear()
        m_intIndex = 1
        ElementConverterA(conv_buf, m_intSignatureValue, data_direction, m_intIndex)
        ConvertSignatureValueToString(SignatureType.Last)
        ElementConverterA(conv_buf, m_intSignatureValue, data_direction, m_intIndex)
        ConvertSignatureValueToString(SignatureType.Last)
        ElementConverterA(conv_buf, m_intSignatureValue, data_direction, m_intIndex)
        ConvertSignatureValueToString(SignatureType.Last)

    End Sub
    Public Function ConvertSignatureValueToString(Optional ByVal RequestedSignatureType As SignatureType = SignatureType.Last, Optional RequestedSignatureValue As UInt32 = 0) As String
        ' A zero argument keeps the value last read by CopyData. A caller converting a new value
        ' therefore has to pass a value that is not zero.
        If RequestedSignatureValue > 0 Then m_intSignatureValue = RequestedSignatureValue
        ' With a zero value the requested SignatureType is not used, and the entry is always
        ' appended.
        If m_intSignatureValue = 0 Then
            ' A zero value adds "EMPTY" to the string list and 0 to the number list, so the two
            ' lists stay aligned. The return value is then "EMPTY".
            m_strSignature = "EMPTY"
            m_listIntSignature.Add(m_intSignatureValue)
            m_listStrSignature.Add("EMPTY")
        Else
            m_strSignature = FromDosTimeFormatToTime(CLng(m_intSignatureValue))
            WriteLoggerFile("cSignature", "ConvertSignatureValueToString", m_intControllerID, , "[S I G N A T U R E   R E A D: " & m_intSignatureValue.ToString & "],[S I G N A T U R E   C O N V E R T E D: " & m_strSignature & "]", , m_boolLog)
            m_listIntSignature.Add(m_intSignatureValue)
            TrimDateTime()
            ' Replacing in place needs the list to already hold that position, for example after
            ' ResetSignatures. The number list is still appended to, so the two lists can then
            ' differ in length.
            If RequestedSignatureType <> SignatureType.Last Then
                m_listStrSignature(CInt(RequestedSignatureType)) = m_strSignature
            Else
                m_listStrSignature.Add(m_strSignature)
            End If
        End If
        Return m_strSignature
    End Function
    Public Sub ResetSignatures()
        m_listStrSignature.Clear()
        ' Only the string list is refilled, and the number list keeps its entries.
        m_listStrSignature.AddRange(New String() {"", "", ""})
    End Sub
    Private Sub TrimDateTime()
        ' Applies each of the three replacement pairs: ':' and '\' are removed and spaces become
        ' '_'. For example, "a\b c:d" becomes "ab_cd".
        For X As Integer = 0 To 2
            m_strSignature = m_strSignature.Replace(m_strArrayDateTimeCharReplacment(X, 0), m_strArrayDateTimeCharReplacment(X, 1))
        Next
    End Sub
End Class
