' Keeps the controller time in a version-dependent numeric form, a Single for table version 1 and
' a Short otherwise, and exchanges it with the table buffer through CopyData. Each CopyData call
' also refreshes the formatted text that FotmatedTime returns, so setting Time alone leaves that
' text unchanged until the next copy.
Option Explicit On
Imports DalnoMex
Imports SolnoLio
Imports DalnoMex.Utilities

Public Class ACTimeTable
    Inherits cEmptyTable

#Region "Constants & Variables"

    Private m_sngTimer As Single
    Private m_IntTimer As Short
    ' Numeric time.
    Private m_strTime As String
    ' Formatted time.

#End Region

#Region "Accessors"

    ''' <summary>
    ''' Value is narrowed implicitly to the field that Table_Version selects, so it must fit that
    ''' type; a non-numeric or out-of-range value throws.
    ''' </summary>
    Public WriteOnly Property Time() As Object
        Set(ByVal value As Object)
            If Me.Table_Version = 1 Then
                m_sngTimer = value
            Else
                m_IntTimer = value
            End If
        End Set
    End Property

    Public ReadOnly Property FotmatedTime() As String
        Get
            Return m_strTime
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        ' Command ID 52 identifies this table to the base class.
        m_intTableCommandID = 52
        MyBase.enable_send_to = True
    End Sub

#End Region

#Region "Overrides"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        Else
            CopyDataVer2(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Dim intNumOfElements As Integer

        Try
            intNumOfElements = 1
            ' Float.
            Utilities.ElementConverter(conv_buf, m_sngTimer, data_direction, intNumOfElements, IsBigEndian)

            ' This runs after the conversion in both directions, so the text matches the numeric
            ' value just read or just written.
            m_strTime = CStr(FromNumToTime(m_sngTimer))
        Catch ex As Exception
            Utilities.WriteErrorToFile(Me.GetType.Name, "CopyData", data_direction, 0, ex.Message, 0, True)
        End Try
    End Sub

    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)

        Dim intNumOfElements As Integer

        Try
            intNumOfElements = 1
            ' (Shortnum) 16 bits.
            Utilities.ElementConverter(conv_buf, m_IntTimer, data_direction, intNumOfElements, IsBigEndian)

            m_strTime = FromNumToTime(m_IntTimer)
        Catch ex As Exception
            Utilities.WriteErrorToFile(Me.GetType.Name, "CopyData", data_direction, 0, ex.Message, 0, True)
        End Try
    End Sub


#End Region

End Class
