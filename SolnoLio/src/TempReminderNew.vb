' Keeps a previous target, a current target and a day in a private structure, and copies them to
' or from the inherited conversion buffer under command ID &H109. InitializeTable sizes conv_buf
' after the base initialization runs. It has to be called before CopyData touches the buffer.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class TempReminderNew
    Inherits cPlatinumTable
#Region "Declations"

    Public Structure TempReminder_Struct
        Public m_intPrevTarget As Single
        Public m_intCurrentTarget As Single
        Public m_intDay As Short
    End Structure

    Dim temp_reminder As New TempReminder_Struct

    Sub New()
        MyBase.New()

        ' This is assigned after MyBase.New, so it replaces any command ID the base constructor
        ' set.
        m_intTableCommandID = &H109

    End Sub


#End Region

#Region "Properties"

    Public Property Day() As Short
        Get
            Return temp_reminder.m_intDay
        End Get
        Set(Value As Short)
            temp_reminder.m_intDay = Value
        End Set
    End Property

    Public Property PrevTarget() As Single
        Get
            Return temp_reminder.m_intPrevTarget
        End Get
        Set(Value As Single)
            temp_reminder.m_intPrevTarget = Value
        End Set
    End Property

    Public Property CurrentTarget() As Single
        Get
            Return temp_reminder.m_intCurrentTarget
        End Get
        Set(Value As Single)
            temp_reminder.m_intCurrentTarget = Value
        End Set
    End Property

#End Region

#Region "Public methods"

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' An upper bound of m_intTotalTableDataSize gives one element more than that size.
        ReDim conv_buf(m_intTotalTableDataSize)
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer
        ' Fields are converted from position 1 in the order PrevTarget, CurrentTarget, Day.
        ' Reordering these calls changes the buffer layout.
        index = 1
        ElementConverterA(conv_buf, temp_reminder.m_intPrevTarget, data_direction, index)
        ElementConverterA(conv_buf, temp_reminder.m_intCurrentTarget, data_direction, index)
        ElementConverterA(conv_buf, temp_reminder.m_intDay, data_direction, index)

    End Sub

#End Region

End Class
