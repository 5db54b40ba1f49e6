Option Strict Off

Imports Velvono.Sections.HE_EN
Imports DalnoMex

Public Class Sys_CycleHeaters
    Inherits cPlatinumProTable

    ' Variables
    Dim m_structCycleHeaters

    ''' <summary>
    ''' The field is declared without a type, so it is an Object and its members are late bound.
    ''' CSng converts the result back to a Single.
    ''' </summary>
    Public Property Low_Diff() As Single
        Get
            Return CSng(m_structCycleHeaters.LowDiff)
        End Get
        Set(value As Single)
            m_structCycleHeaters.LowDiff = value
        End Set
    End Property

    Public Property High_Diff() As Single
        Get
            Return CSng(m_structCycleHeaters.HighDiff)
        End Get
        Set(value As Single)
            m_structCycleHeaters.HighDiff = value
        End Set
    End Property

    Public Property Min_On_Time() As Integer
        Get
            Return CInt(m_structCycleHeaters.MinOnTime)
        End Get
        Set(value As Integer)
            m_structCycleHeaters.MinOnTime = value
        End Set
    End Property

    ' Structure
    Private Structure Sys_CycleHeaters_Struct
        Public LowDiff As Single
        Public HighDiff As Single
        Public MinOnTime As Integer
    End Structure
    '------------------------------------------------------------------------------
    ' Name:				Sub new
    ' Inputs:	        Nothing
    ' Output:
    '  
    ' Details           How to initialize the varible in the new class , all variable initialized here for each class.


    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 98
        enable_send_to = True
    End Sub

    '------------------------------------------------------------------------------
    ' Name:				InitializeTable
    ' Inputs:	        TablePreferncesSet As Object , RelatedObjects As List(Of Object)
    '  
    ' Details           How to initialize the table in the new class , all variable initialized here for each class.
    Public Overrides Sub InitializeTable(TablePreferncesSet As [Object], Optional RelatedObjects As List(Of Object) = Nothing)
        'first call the base initialize 
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        'init specific object
        m_structCycleHeaters = New Sys_CycleHeaters_Struct
        ' The record size comes from the structure, and the whole table is exactly one record.
        m_intRecordSize = Utilities.sizeof(m_structCycleHeaters)
        m_intTotalTableDataSize = CInt(m_intRecordSize)
    End Sub


    Public Overrides Sub CopyData(data_direction As DataDirection)
        Select Case Table_Version
            ' Only version 1 has a buffer layout. For any other Table_Version, neither conv_buf
            ' nor the fields are touched.
            Case 1
                CopyDataVer1(data_direction)
        End Select
    End Sub

    Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim current_version As Integer = 1
        Try
            ' The call order sets the buffer layout: LowDiff, HighDiff, then MinOnTime. Reordering
            ' these lines changes what the controller reads.
            ElementConverterA(conv_buf, m_structCycleHeaters.LowDiff, data_direction, current_version)
            ElementConverterA(conv_buf, m_structCycleHeaters.HighDiff, data_direction, current_version)
            ElementConverterA(conv_buf, m_structCycleHeaters.MinOnTime, data_direction, current_version)

        Catch ex As Exception
            ' The new exception carries only the table name. The original error is not attached as
            ' the inner exception.
            Throw New Exception("In Sys_CycleHeaters CopyData")

        End Try

    End Sub
End Class
