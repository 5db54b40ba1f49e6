' Keeps one day and temperature pair in a private structure and copies it to or from the inherited
' conversion buffer. InitializeTable sizes conv_buf after the base initialization runs, so it has
' to be called before CopyData uses the buffer.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class TempReminder
    Inherits cPlatinumTable
#Region "Declations"

    Public Structure TempReminder_Struct
        Public Day As Short
        Public temp As Short
    End Structure

    Dim temp_reminder As New TempReminder_Struct

#End Region

#Region "Properties"

    Public Property Day() As Short
        Get
            Return temp_reminder.Day
        End Get
        Set(Value As Short)
            temp_reminder.Day = Value
        End Set
    End Property

    Public Property Temp() As Short
        Get
            Return temp_reminder.temp
        End Get
        Set(Value As Short)
            temp_reminder.temp = Value
        End Set
    End Property

#End Region

#Region "Public methods"

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' ReDim takes an upper bound, so the buffer holds m_intTotalTableDataSize plus one
        ' elements.
        ReDim conv_buf(m_intTotalTableDataSize)
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer
        ' Conversion starts at position 1 and each call moves index on, so Day sits in the buffer
        ' before temp.
        index = 1
        ElementConverterA(conv_buf, temp_reminder.Day, data_direction, index)
        ElementConverterA(conv_buf, temp_reminder.temp, data_direction, index)
    End Sub

#End Region

End Class
