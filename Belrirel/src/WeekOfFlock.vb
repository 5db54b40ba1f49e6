Option Explicit On

Imports DalnoMex

Public Class WeekOfFlock
    Inherits SolnoLio.cTable

    ' ===========================================================================================================================================================================
    ' This class was developed to store the information from the structure WeekOfFlock_Struct that it is defined in system.vb file
    ' But in addition, it inherites and exteneds the features of SolnoLio.cTable
    ' ===========================================================================================================================================================================
    Private week_of_flock As WeekOfFlock_Struct                    ' This will be the variable name that holds that information


    Public Property Day() As Byte
        Get
            Return week_of_flock.dd
        End Get
        Set(ByVal Value As Byte)
            week_of_flock.dd = Value
        End Set
    End Property
    Public Property Month() As Byte
        Get
            Return week_of_flock.MM
        End Get
        Set(ByVal Value As Byte)
            week_of_flock.MM = Value
        End Set
    End Property
    ''' <summary>
    ''' Shadows the base member of the same name. Day and dd read and write the same field, so
    ''' setting either changes both.
    ''' </summary>
    Public Shadows Property dd() As Byte
        Get
            Return week_of_flock.dd
        End Get
        Set(ByVal Value As Byte)
            week_of_flock.dd = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as a Byte, so it holds 0 to 255 and cannot carry a four-digit year.
    ''' </summary>
    Public Property Year() As Byte
        Get
            Return week_of_flock.yy
        End Get
        Set(ByVal Value As Byte)
            week_of_flock.yy = Value
        End Set
    End Property
    Public Property DayOfWeek() As Byte
        Get
            Return week_of_flock.Day_Of_Week
        End Get
        Set(ByVal value As Byte)
            week_of_flock.Day_Of_Week = value
        End Set
    End Property


    ' Constructor is being used to set basic information of the Table (can contains more lines of code than just assignments)
    Public Sub New()
        m_intTableCommandID = 93                    ' Set the value either in the construtctor or the InitializeTable
        _ShowColumnsHeader = True

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Any other Table_Version leaves the date untouched.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer
        ' A failed conversion is only reported, and fields converted before it keep their new
        ' values.
        Try
            i = 1
            ' Fields travel in this fixed order: dd, MM, yy, Day_Of_Week, one Byte each, starting
            ' at buffer position 1. Reordering these calls misplaces every field after the change.
            Utilities.ElementConverter(conv_buf, week_of_flock.dd, data_direction, i, IsBigEndian)
            Utilities.ElementConverter(conv_buf, week_of_flock.MM, data_direction, i, IsBigEndian)
            Utilities.ElementConverter(conv_buf, week_of_flock.yy, data_direction, i, IsBigEndian)
            Utilities.ElementConverter(conv_buf, week_of_flock.Day_Of_Week, data_direction, i, IsBigEndian)
        Catch excp As Exception
            MessageBox.Show(excp.Message, "EggsCollection::CopyDataVer1")
        End Try

    End Sub
    ''' <summary>
    ''' This table has no grid of its own, so the display hooks below do nothing.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' This function can be empty.
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ' This function can be empty as well
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub


End Class
