' Receives the controller's main screen snapshot for table command 10 and exposes it as
' display-ready properties. CopyData fills the private MainScreen_Struct from conv_buf field by
' field, and InitializeTable sizes the table from that same structure, so the two must change
' together. The read-only properties turn raw fields into language strings, time text or view
' weights. Until CopyData has run, they report values built from a zeroed structure.
Imports DalnoMex
Imports SolnoLio

Public Class MainScreen
    Inherits cEmptyTable

    ''' <summary>
    ''' Assigning Nothing to a structure sets every field to zero, so the properties return
    ''' zero-based values before the first transfer.
    ''' </summary>
    Private main_screen As MainScreen_Struct = Nothing

    Sub New()
        MyBase.New()
        m_intTableCommandID = 10
    End Sub

    Public ReadOnly Property AlarmStatus() As String
        Get
            ' The byte is appended to the key: AlarmStatus 1 looks up "RSC2_OFF_ON1" and 0 looks
            ' up "RSC2_OFF_ON0".
            Return Language("RSC2_OFF_ON" & main_screen.AlarmStatus)
        End Get
    End Property

    Public ReadOnly Property ttime() As String
        Get
            Return Utilities.FromNumToTime(main_screen.time)
        End Get
    End Property

    Public ReadOnly Property Growth_Day() As Integer
        Get
            Return main_screen.GrowthDay
        End Get
    End Property

    ''' <summary>
    ''' This is the default property. With C_Type 10 the label comes from the scale type byte; for
    ''' example, ScaleType_1 = 2 gives the key "RSC2_ScaleType2". Any other C_Type returns the plain
    ''' scale 1 label.
    ''' </summary>
    Default Public ReadOnly Property ScaleType_1(ByVal C_Type As Byte) As String
        Get
            Dim ScleScale1 As String = Language("RSC2_Scale1")
            If C_Type = 10 Then
                ScleScale1 = Language("RSC2_ScaleType" & main_screen.ScaleType_1)
            End If

            Return ScleScale1
        End Get
    End Property

    ''' <summary>
    ''' Follows the same rule as ScaleType_1 but for scale 2. It is not the default property, so it
    ''' must be called by name.
    ''' </summary>
    Public ReadOnly Property ScaleType_2(ByVal C_Type As Byte) As String
        Get
            Dim ScleScale2 As String = Language("RSC2_Scale2")
            If C_Type = 10 Then
                ScleScale2 = Language("RSC2_ScaleType" & main_screen.ScaleType_2)
            End If

            Return ScleScale2
        End Get
    End Property

    Public ReadOnly Property AvWeight_1() As Single
        Get
            ' The raw value is divided by 1000 before WeightToView, so 2350 becomes 2.35. The
            ' weight, deviation and gain properties below use the same step.
            Return WeightToView(main_screen.AvWeight_1 / 1000, False)
        End Get
    End Property

    Public ReadOnly Property AvWeight_2() As Single
        Get
            Return WeightToView(main_screen.AvWeight_2 / 1000, False)
        End Get
    End Property

    Public ReadOnly Property ReferenceWeight_1() As Single
        Get
            Return WeightToView(main_screen.ReferenceWeight_1 / 1000, False)
        End Get
    End Property

    Public ReadOnly Property ReferenceWeight_2() As Single
        Get
            Return WeightToView(main_screen.ReferenceWeight_2 / 1000, False)
        End Get
    End Property

    Public ReadOnly Property S_D_1() As Single
        Get
            Return WeightToView(main_screen.S_D_1 / 1000, False)
        End Get
    End Property

    Public ReadOnly Property S_D_2() As Single
        Get
            Return WeightToView(main_screen.S_D_2 / 1000, False)
        End Get
    End Property

    Public ReadOnly Property Daily_Gain_1() As Single
        Get
            ' Daily_Gain_1 is a Short, so a negative raw value such as -500 reaches WeightToView
            ' as -0.5. The same holds for the LastWeight and Daily_Gain_2 fields.
            Return WeightToView(main_screen.Daily_Gain_1 / 1000, False)
        End Get
    End Property

    Public ReadOnly Property Daily_Gain_2() As Single
        Get
            Return WeightToView(main_screen.Daily_Gain_2 / 1000, False)
        End Get
    End Property

    Public ReadOnly Property NoOfWeights_1() As System.UInt16
        Get
            ' Counts, uniformity and C_V values are returned as stored, with no division.
            Return main_screen.NoOfWeights_1
        End Get
    End Property

    Public ReadOnly Property NoOfWeights_2() As System.UInt16
        Get
            Return main_screen.NoOfWeights_2
        End Get
    End Property

    Public ReadOnly Property Uniformity_1() As System.UInt16
        Get
            Return main_screen.Uniformity_1
        End Get
    End Property

    Public ReadOnly Property Uniformity_2() As System.UInt16
        Get
            Return main_screen.Uniformity_2
        End Get
    End Property

    Public ReadOnly Property C_V_1() As System.UInt16
        Get
            Return main_screen.C_V_1
        End Get
    End Property

    Public ReadOnly Property C_V_2() As System.UInt16
        Get
            Return main_screen.C_V_2
        End Get
    End Property

    Public ReadOnly Property LastWeight_1() As Single
        Get
            Return WeightToView(main_screen.LastWeight_1 / 1000, False)
        End Get
    End Property

    Public ReadOnly Property LastWeight_2() As Single
        Get
            Return WeightToView(main_screen.LastWeight_2 / 1000, False)
        End Get
    End Property

    Public ReadOnly Property Curve() As Byte
        Get
            ' The curve bytes are returned as stored, with no language lookup.
            Return main_screen.CurveType
        End Get

    End Property

    Public ReadOnly Property CurveBreScale1() As Byte
        Get
            Return main_screen.CurveTypeBreScale1
        End Get

    End Property

    Public ReadOnly Property CurveBreScale2() As Byte
        Get
            Return main_screen.CurveTypeBreScale2
        End Get

    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The record size comes from the structure itself, so adding a field to MainScreen_Struct
        ' also changes TableSize, and CopyData must then convert that field too.
        m_intRecordSize = Utilities.sizeof(main_screen)
        Me.TableSize = m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim DataSize As Integer = 1
        ' The calls follow the structure's declaration order, which is the order in which fields
        ' are taken from or put into conv_buf. Reordering them shifts every later field. DataSize
        ' 1 means one element per call, whatever the field's width.
        Utilities.ElementConverter(conv_buf, main_screen.AlarmStatus, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.time, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.GrowthDay, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.ScaleType_1, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.AvWeight_1, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.ReferenceWeight_1, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.NoOfWeights_1, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.S_D_1, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.Uniformity_1, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.Daily_Gain_1, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.C_V_1, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.LastWeight_1, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.ScaleType_2, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.AvWeight_2, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.ReferenceWeight_2, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.NoOfWeights_2, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.S_D_2, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.Uniformity_2, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.Daily_Gain_2, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.C_V_2, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.LastWeight_2, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.CurveType, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.CurveTypeBreScale1, data_direction, DataSize, IsBigEndian)
        Utilities.ElementConverter(conv_buf, main_screen.CurveTypeBreScale2, data_direction, DataSize, IsBigEndian)

    End Sub

    ''' <summary>
    ''' The declaration order mirrors CopyData. The Short fields (time, GrowthDay, Daily_Gain and
    ''' LastWeight) are signed, while the other two-byte fields are UInt16.
    ''' </summary>
    Structure MainScreen_Struct
        Dim AlarmStatus As Byte
        Dim time As Short
        Dim GrowthDay As Short
        Dim ScaleType_1 As Byte
        Dim AvWeight_1 As UInt16
        Dim ReferenceWeight_1 As UInt16
        Dim NoOfWeights_1 As UInt16
        Dim S_D_1 As UInt16
        Dim Uniformity_1 As UInt16
        Dim Daily_Gain_1 As Short
        Dim C_V_1 As UInt16
        Dim LastWeight_1 As Short
        Dim ScaleType_2 As Byte
        Dim AvWeight_2 As UInt16
        Dim ReferenceWeight_2 As UInt16
        Dim NoOfWeights_2 As UInt16
        Dim S_D_2 As UInt16
        Dim Uniformity_2 As UInt16
        Dim Daily_Gain_2 As Short
        Dim C_V_2 As UInt16
        Dim LastWeight_2 As Short
        Dim CurveType As Byte
        Dim CurveTypeBreScale1 As Byte
        Dim CurveTypeBreScale2 As Byte

    End Structure

    ''' <summary>
    ''' Values run 0 to 4 in declaration order: Bro 0, BreF 1, BreM 2, PulF 3, PulM 4.
    ''' </summary>
    Public Enum eScaleType As Byte
        Bro = 0
        BreF
        BreM
        PulF
        PulM
    End Enum
End Class
