''' <summary>
''' Set points of water and feed of the breeder controllers, with the feed cycle.
''' </summary>
Public Class Sys_WaterAndFeed_BreederNew
    Inherits cPlatinumProTable

    ''' <summary>
    ''' This holds the same fields as Sys_WaterAndFeed_Breeder's structure with FeedCycle and Dummy
    ''' in front: two single bytes plus 28 bytes gives the 30 set in New. The two nested structures
    ''' are separate types, so a value of one cannot be assigned to the other.
    ''' </summary>
    Public Structure WaterAndFeedBreeder_Struct
        Dim FeedCycle As Byte
        ''' <summary>
        ''' No property exposes Dummy, but CopyData still copies it. It keeps the record at 30 bytes
        ''' and moves TargetFrom to two bytes into the record. Whatever value Dummy holds is copied
        ''' along with the rest.
        ''' </summary>
        Dim Dummy As Byte
        Dim TargetFrom As Short
        Dim TargetTo As Short
        Dim LineDown1 As Short
        Dim LineUp1 As Short
        Dim LineDown2 As Short
        Dim LineUp2 As Short
        Dim WaterCycleOn As UShort
        Dim WaterCycleOff As UShort
        Dim FeederCycleOn As UShort
        Dim FeederCycleOff As UShort
        Dim AugerCycleOn As UShort
        Dim AugerCycleOff As UShort
        Dim TargetOffset As Single
    End Structure

    ''' <summary>
    ''' The grid code in SystemParameters reads members of this field directly, for example
    ''' m_structWaterAndFeed.TargetFrom, and does not go through the properties. Since the field is
    ''' a structure, a local copy of it does not write back to the table.
    ''' </summary>
    Public m_structWaterAndFeed As WaterAndFeedBreeder_Struct

    Public Sub New()
        MyBase.New()
        ' Record size without the header byte. CopyData's ReDim conv_buf(30) therefore gives
        ' elements 0 to 30.
        m_intTotalTableDataSize = 30
    End Sub

    ''' <summary>
    ''' In the grid, TargetFrom, TargetTo and the four line values are passed through FromNumToTime
    ''' before display, so their stored numbers are not the text the user sees.
    ''' </summary>
    Public Property TargetFrom() As Short
        Get
            Return m_structWaterAndFeed.TargetFrom
        End Get
        Set(value As Short)
            m_structWaterAndFeed.TargetFrom = value
        End Set
    End Property

    Public Property TargetTo() As Short
        Get
            Return m_structWaterAndFeed.TargetTo
        End Get
        Set(value As Short)
            m_structWaterAndFeed.TargetTo = value
        End Set
    End Property

    Public Property LineDown1() As Short
        Get
            Return m_structWaterAndFeed.LineDown1
        End Get
        Set(value As Short)
            m_structWaterAndFeed.LineDown1 = value
        End Set
    End Property

    Public Property LineUp1() As Short
        Get
            Return m_structWaterAndFeed.LineUp1
        End Get
        Set(value As Short)
            m_structWaterAndFeed.LineUp1 = value
        End Set
    End Property

    Public Property LineDown2() As Short
        Get
            Return m_structWaterAndFeed.LineDown2
        End Get
        Set(value As Short)
            m_structWaterAndFeed.LineDown2 = value
        End Set
    End Property

    Public Property LineUp2() As Short
        Get
            Return m_structWaterAndFeed.LineUp2
        End Get
        Set(value As Short)
            m_structWaterAndFeed.LineUp2 = value
        End Set
    End Property

    ''' <summary>
    ''' The water, feeder and auger cycle values are shown in the grid as stored. Their label keys
    ''' end in ".Sec".
    ''' </summary>
    Public Property WaterCycleOn() As UShort
        Get
            Return m_structWaterAndFeed.WaterCycleOn
        End Get
        Set(value As UShort)
            m_structWaterAndFeed.WaterCycleOn = value
        End Set
    End Property

    Public Property WaterCycleOff() As UShort
        Get
            Return m_structWaterAndFeed.WaterCycleOff
        End Get
        Set(value As UShort)
            m_structWaterAndFeed.WaterCycleOff = value
        End Set
    End Property

    Public Property FeederCycleOn() As UShort
        Get
            Return m_structWaterAndFeed.FeederCycleOn
        End Get
        Set(value As UShort)
            m_structWaterAndFeed.FeederCycleOn = value
        End Set
    End Property

    Public Property FeederCycleOff() As UShort
        Get
            Return m_structWaterAndFeed.FeederCycleOff
        End Get
        Set(value As UShort)
            m_structWaterAndFeed.FeederCycleOff = value
        End Set
    End Property

    Public Property AugerCycleOn() As UShort
        Get
            Return m_structWaterAndFeed.AugerCycleOn
        End Get
        Set(value As UShort)
            m_structWaterAndFeed.AugerCycleOn = value
        End Set
    End Property

    Public Property AugerCycleOff() As UShort
        Get
            Return m_structWaterAndFeed.AugerCycleOff
        End Get
        Set(value As UShort)
            m_structWaterAndFeed.AugerCycleOff = value
        End Set
    End Property

    ''' <summary>
    ''' The grid shows TargetOffset through DiffToView and registers its row in Decimal_rows. It is
    ''' the only field of this table handled that way.
    ''' </summary>
    Public Property TargetOffset() As Single
        Get
            Return m_structWaterAndFeed.TargetOffset
        End Get
        Set(value As Single)
            m_structWaterAndFeed.TargetOffset = value
        End Set
    End Property

    ''' <summary>
    ''' FeedCycle's property comes last, but the record layout is fixed only by CopyData's call
    ''' order, where FeedCycle comes first.
    ''' </summary>
    Public Property FeedCycle() As Byte
        Get
            Return m_structWaterAndFeed.FeedCycle
        End Get
        Set(value As Byte)
            m_structWaterAndFeed.FeedCycle = value
        End Set
    End Property

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Element 0 holds the header byte, so the record starts at 1.
        Dim index As Integer = 1
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ' FeedCycle and Dummy take the first two record bytes. Leaving out the Dummy call would
        ' shift every later field one byte earlier.
        ElementConverterA(conv_buf, m_structWaterAndFeed.FeedCycle, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.Dummy, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.TargetFrom, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.TargetTo, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.LineDown1, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.LineUp1, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.LineDown2, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.LineUp2, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.WaterCycleOn, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.WaterCycleOff, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.FeederCycleOn, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.FeederCycleOff, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.AugerCycleOn, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.AugerCycleOff, data_direction, index)
        ' TargetOffset is last and fills the final four bytes, ending at element 30.
        ElementConverterA(conv_buf, m_structWaterAndFeed.TargetOffset, data_direction, index)
    End Sub

End Class
