' Keeps a controller date (day, month, two-digit year and weekday) in one Date_Struct and exposes
' each part as a Byte property. CopyData moves the four parts through conv_buf at fixed positions
' 1 to 4, for Table_Version 2 only. ManagmentTime fills the parts from its grid, stores the year
' as an offset from 2000, and transmits this table after its own.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Public Class ManagmentDate
    Inherits cRFS6Table

    Private Date_Handler As Date_Struct

    Sub New()
        MyBase.New()
        Me.m_intTableCommandID = 14
    End Sub

    ''' <summary>
    ''' CByte throws if Table_Version is outside 0 to 255.
    ''' </summary>
    Public ReadOnly Property Version() As Byte
        Get
            Return CByte(Me.Table_Version)
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)


        If Me.Table_Version = 2 Then
            CopyDataVer2(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        ' The positions are fixed: day at 1, month at 2, year at 3 and weekday at 4, rather than a
        ' running index.
        Try
            Utilities.ElementConverter(conv_buf, Date_Handler.dd, data_direction, 1, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, Date_Handler.MM, data_direction, 2, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, Date_Handler.yy, data_direction, 3, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, Date_Handler.Day_Of_Week, data_direction, 4, Me.IsBigEndian)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "time::CopyDataVer2")

        End Try

    End Sub

    Public ReadOnly Property Item() As RFS6_Tables.Date_Struct
        Get
            Return Date_Handler
        End Get

    End Property

    Public Property MM() As Byte
        Get
            Return Date_Handler.MM
        End Get
        Set(ByVal value As Byte)
            Date_Handler.MM = value
        End Set
    End Property

    Public Property dd() As Byte
        Get
            Return Date_Handler.dd
        End Get
        Set(ByVal value As Byte)
            Date_Handler.dd = value
        End Set
    End Property
    ''' <summary>
    ''' This holds the year minus 2000 as written by ManagmentTime, so 24 means 2024.
    ''' </summary>
    Public Property yy() As Byte
        Get
            Return Date_Handler.yy
        End Get
        Set(ByVal value As Byte)
            Date_Handler.yy = value
        End Set
    End Property

    Public Property Day_Of_Week() As Byte
        Get
            Return Date_Handler.Day_Of_Week
        End Get
        Set(ByVal value As Byte)
            Date_Handler.Day_Of_Week = value

        End Set
    End Property


End Class
