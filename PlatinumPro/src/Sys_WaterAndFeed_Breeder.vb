''' <summary>
''' Set points of water and feed of the breeder controllers.
''' </summary>
Public Class Sys_WaterAndFeed_Breeder
    Inherits cPlatinumProTable

    ''' <summary>
    ''' The declared order and sizes define the record: six Shorts (12 bytes), six UShorts (12
    ''' bytes) and one Single (4 bytes) add up to the 28 bytes set in New. Adding, removing or
    ''' retyping a field shifts every later field, so CopyData's call order and
    ''' m_intTotalTableDataSize must be changed with it.
    ''' </summary>
    Public Structure WaterAndFeedBreeder_Struct
        ''' <summary>
        ''' TargetFrom, TargetTo and the four line fields are signed 16-bit, so each holds -32768 to
        ''' 32767.
        ''' </summary>
        Dim TargetFrom As Short
        Dim TargetTo As Short
        Dim LineDown1 As Short
        Dim LineUp1 As Short
        Dim LineDown2 As Short
        Dim LineUp2 As Short
        ''' <summary>
        ''' The six cycle fields are unsigned 16-bit, so each holds 0 to 65535 and cannot store a
        ''' negative value.
        ''' </summary>
        Dim WaterCycleOn As UShort
        Dim WaterCycleOff As UShort
        Dim FeederCycleOn As UShort
        Dim FeederCycleOff As UShort
        Dim AugerCycleOn As UShort
        Dim AugerCycleOff As UShort
        Dim TargetOffset As Single
    End Structure

    ''' <summary>
    ''' The properties below read and write this field's members in place. Because the structure is
    ''' a value type, a copy taken into a local variable and changed there leaves this table
    ''' unchanged.
    ''' </summary>
    Public WaterAndFeedBreeder As WaterAndFeedBreeder_Struct

    Public Sub New()
        MyBase.New()
        ' This is the record size without the header byte. CopyData allocates one more element for
        ' that byte.
        m_intTotalTableDataSize = 28
    End Sub

    ''' <summary>
    ''' Each property passes straight through to its structure member, with no range check or unit
    ''' conversion.
    ''' </summary>
    Public Property TargetFrom() As Short
        Get
            Return WaterAndFeedBreeder.TargetFrom
        End Get
        Set(value As Short)
            WaterAndFeedBreeder.TargetFrom = value
        End Set
    End Property

    Public Property TargetTo() As Short
        Get
            Return WaterAndFeedBreeder.TargetTo
        End Get
        Set(value As Short)
            WaterAndFeedBreeder.TargetTo = value
        End Set
    End Property

    Public Property LineDown1() As Short
        Get
            Return WaterAndFeedBreeder.LineDown1
        End Get
        Set(value As Short)
            WaterAndFeedBreeder.LineDown1 = value
        End Set
    End Property

    Public Property LineUp1() As Short
        Get
            Return WaterAndFeedBreeder.LineUp1
        End Get
        Set(value As Short)
            WaterAndFeedBreeder.LineUp1 = value
        End Set
    End Property

    Public Property LineDown2() As Short
        Get
            Return WaterAndFeedBreeder.LineDown2
        End Get
        Set(value As Short)
            WaterAndFeedBreeder.LineDown2 = value
        End Set
    End Property

    Public Property LineUp2() As Short
        Get
            Return WaterAndFeedBreeder.LineUp2
        End Get
        Set(value As Short)
            WaterAndFeedBreeder.LineUp2 = value
        End Set
    End Property

    Public Property WaterCycleOn() As UShort
        Get
            Return WaterAndFeedBreeder.WaterCycleOn
        End Get
        Set(value As UShort)
            WaterAndFeedBreeder.WaterCycleOn = value
        End Set
    End Property

    Public Property WaterCycleOff() As UShort
        Get
            Return WaterAndFeedBreeder.WaterCycleOff
        End Get
        Set(value As UShort)
            WaterAndFeedBreeder.WaterCycleOff = value
        End Set
    End Property

    Public Property FeederCycleOn() As UShort
        Get
            Return WaterAndFeedBreeder.FeederCycleOn
        End Get
        Set(value As UShort)
            WaterAndFeedBreeder.FeederCycleOn = value
        End Set
    End Property

    Public Property FeederCycleOff() As UShort
        Get
            Return WaterAndFeedBreeder.FeederCycleOff
        End Get
        Set(value As UShort)
            WaterAndFeedBreeder.FeederCycleOff = value
        End Set
    End Property

    Public Property AugerCycleOn() As UShort
        Get
            Return WaterAndFeedBreeder.AugerCycleOn
        End Get
        Set(value As UShort)
            WaterAndFeedBreeder.AugerCycleOn = value
        End Set
    End Property

    Public Property AugerCycleOff() As UShort
        Get
            Return WaterAndFeedBreeder.AugerCycleOff
        End Get
        Set(value As UShort)
            WaterAndFeedBreeder.AugerCycleOff = value
        End Set
    End Property

    Public Property TargetOffset() As Single
        Get
            Return WaterAndFeedBreeder.TargetOffset
        End Get
        Set(value As Single)
            WaterAndFeedBreeder.TargetOffset = value
        End Set
    End Property

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Starting at 1 leaves element 0 for the header byte. The same index variable goes to
        ' every call in turn.
        Dim index As Integer = 1
        ' VB's ReDim takes the upper bound, so ReDim conv_buf(28) gives elements 0 to 28: 29
        ' bytes, the header byte plus the 28-byte record. A buffer that already exists is kept at
        ' whatever length it has.
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ' The call order is the record layout and mirrors the structure's declaration. The same
        ' data_direction goes to every call, so this one list defines the layout whichever way it
        ' is used.
        ElementConverterA(conv_buf, WaterAndFeedBreeder.TargetFrom, data_direction, index)
        ElementConverterA(conv_buf, WaterAndFeedBreeder.TargetTo, data_direction, index)
        ElementConverterA(conv_buf, WaterAndFeedBreeder.LineDown1, data_direction, index)
        ElementConverterA(conv_buf, WaterAndFeedBreeder.LineUp1, data_direction, index)
        ElementConverterA(conv_buf, WaterAndFeedBreeder.LineDown2, data_direction, index)
        ElementConverterA(conv_buf, WaterAndFeedBreeder.LineUp2, data_direction, index)
        ElementConverterA(conv_buf, WaterAndFeedBreeder.WaterCycleOn, data_direction, index)
        ElementConverterA(conv_buf, WaterAndFeedBreeder.WaterCycleOff, data_direction, index)
        ElementConverterA(conv_buf, WaterAndFeedBreeder.FeederCycleOn, data_direction, index)
        ElementConverterA(conv_buf, WaterAndFeedBreeder.FeederCycleOff, data_direction, index)
        ElementConverterA(conv_buf, WaterAndFeedBreeder.AugerCycleOn, data_direction, index)
        ElementConverterA(conv_buf, WaterAndFeedBreeder.AugerCycleOff, data_direction, index)
        ' TargetOffset takes the last four bytes of the record, which starts at element 1, so it
        ' ends at element 28.
        ElementConverterA(conv_buf, WaterAndFeedBreeder.TargetOffset, data_direction, index)
    End Sub

End Class
