' Maps a plug-and-play table into a structure holding an alarm byte, five slot bytes, two
' analog-in bytes, a digital array sized by version, an analog-out byte and a scale byte, and
' exposes these read-only. CopyData builds the structure's arrays from the table version on first
' use, then picks the version 5 or version 6 layout. The two layouts convert the same fields but
' put the digital array after or before the slots and analog inputs. For other versions the arrays
' are built but nothing is converted.
Imports DalnoMex
Imports SolnoLio
Imports DalnoMex.Utilities
Public Class PlugAndPlay
    Inherits cEmptyTable


    Private m_objPlugAndPlay_Struct As PlugAndPlay_Struct

    Private Const NUMBER_OF_SLOTS As Integer = 5

    Public Sub New()

        m_intTableCommandID = 22

    End Sub

    Public ReadOnly Property Alarm() As Byte
        Get
            Return m_objPlugAndPlay_Struct.alarm
        End Get
    End Property

    Public ReadOnly Property AnalogOut() As Byte
        Get
            Return m_objPlugAndPlay_Struct.analog_out
        End Get
    End Property

    ''' <summary>
    ''' One-based: index 1 reads analog_in(0) and index 2 reads analog_in(1). Before the first
    ''' CopyData the array is Nothing, so reading it raises an exception.
    ''' </summary>
    Default Public ReadOnly Property AnalogIn(ByVal index As Integer) As Byte
        Get
            Return m_objPlugAndPlay_Struct.analog_in(index - 1)
        End Get
    End Property

    ''' <summary>
    ''' Zero-based, unlike AnalogIn; for example, with the one-element version 6 digital array,
    ''' index 0 returns the byte, and index 1 or higher returns 0.
    ''' </summary>
    Public ReadOnly Property Digital(ByVal index As Integer) As Byte
        Get
            If index >= m_objPlugAndPlay_Struct.digital.Length Then
                Return 0
            Else
                Return m_objPlugAndPlay_Struct.digital(index)
            End If
        End Get
    End Property

    Public ReadOnly Property Scales() As Byte
        Get
            Return m_objPlugAndPlay_Struct.scale
        End Get
    End Property

    ''' <summary>
    ''' The first conversion sizes the struct's arrays by PlugAndPlay_Struct.New for the table's
    ''' version; a default struct holds Nothing arrays.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If m_objPlugAndPlay_Struct.slot Is Nothing Then m_objPlugAndPlay_Struct = New PlugAndPlay_Struct(Me.Table_Version)
        If Me.Table_Version = 5 Then
            CopyDataVer5(data_direction)
        ElseIf Me.Table_Version = 6 Then

            CopyDataVer6(data_direction)
        End If


    End Sub


    Private Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1
        ElementConverter(conv_buf, m_objPlugAndPlay_Struct.alarm, data_direction, index, Me.IsBigEndian)

        ' Version 5 order is alarm, five slots, two analog inputs, the digital bytes, analog out,
        ' then scale.
        For cnt = 0 To m_objPlugAndPlay_Struct.slot.Length - 1
            ElementConverter(conv_buf, m_objPlugAndPlay_Struct.slot(cnt), data_direction, index, Me.IsBigEndian)
        Next cnt
        For cnt = 0 To m_objPlugAndPlay_Struct.analog_in.Length - 1
            ElementConverter(conv_buf, m_objPlugAndPlay_Struct.analog_in(cnt), data_direction, index, Me.IsBigEndian)
        Next cnt
        For cnt = 0 To m_objPlugAndPlay_Struct.digital.Length - 1
            ElementConverter(conv_buf, m_objPlugAndPlay_Struct.digital(cnt), data_direction, index, Me.IsBigEndian)
        Next cnt

        ElementConverter(conv_buf, m_objPlugAndPlay_Struct.analog_out, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, m_objPlugAndPlay_Struct.scale, data_direction, index, Me.IsBigEndian)


    End Sub
    Private Sub CopyDataVer6(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1
        ElementConverter(conv_buf, m_objPlugAndPlay_Struct.alarm, data_direction, index, Me.IsBigEndian)

        ' Version 6 moves the digital bytes, a single one in this version, ahead of the slots.
        For cnt = 0 To m_objPlugAndPlay_Struct.digital.Length - 1
            ElementConverter(conv_buf, m_objPlugAndPlay_Struct.digital(cnt), data_direction, index, Me.IsBigEndian)
        Next cnt
        For cnt = 0 To m_objPlugAndPlay_Struct.slot.Length - 1
            ElementConverter(conv_buf, m_objPlugAndPlay_Struct.slot(cnt), data_direction, index, Me.IsBigEndian)
        Next cnt
        For cnt = 0 To m_objPlugAndPlay_Struct.analog_in.Length - 1
            ElementConverter(conv_buf, m_objPlugAndPlay_Struct.analog_in(cnt), data_direction, index, Me.IsBigEndian)
        Next cnt

        ElementConverter(conv_buf, m_objPlugAndPlay_Struct.analog_out, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, m_objPlugAndPlay_Struct.scale, data_direction, index, Me.IsBigEndian)


    End Sub
    Public Structure PlugAndPlay_Struct
        Public alarm As Byte
        Public slot() As Byte
        Public analog_in() As Byte
        Public digital() As Byte
        Public analog_out As Byte
        Public scale As Byte

        ''' <summary>
        ''' Slots and analog inputs have fixed sizes, and only the digital array depends on the
        ''' version: two bytes for versions 0 to 5 and one for version 6. So version 5 has
        ''' 1+5+2+2+1+1 = 12 Byte fields, and version 6 has 11.
        ''' </summary>
        Public Sub New(ByVal PNP_TableVersion As TableVersion)

            ReDim slot(NUMBER_OF_SLOTS - 1)
            ReDim analog_in(1)

            Select Case PNP_TableVersion

                ' A version outside 0 to 6 matches no case and leaves digital as Nothing.
                Case 0, 1, 2, 3, 4, 5
                    ReDim digital(1)

                Case 6
                    ReDim digital(0)

            End Select

        End Sub
    End Structure

    Public Structure scale_p_and_p
        Dim c_s As Byte
    End Structure


End Class
