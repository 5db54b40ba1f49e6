Imports DalnoMex
Imports SolnoLio
Imports AC2000_Broiler

''' <summary>
''' Holds the controller's main status screen. It is only read into the structure; the grid
''' overrides below do not display or edit it.
''' </summary>
Public Class General

    ''' <summary>
    ''' Main screen data class
    ''' </summary>
    ''' <remarks></remarks>
    Public Class MainScreen
        Inherits cTable
        ''' <summary>
        ''' Main screen data structure
        ''' </summary>
        ''' <remarks></remarks>
        Public Structure MainScreen_Struct
            ''' <summary>
            ''' The fields from vent_level to daily_water are transferred in this order by
            ''' CopyDataVer2, so the order here mirrors the record layout.
            ''' </summary>
            Public vent_level As Byte
            Public heater As Byte
            Public cooling As Byte
            Public alarm As Byte
            Public pressure_unit As Byte
            Public growth_day As Short
            Public static_pressure As Short
            Public target_pressure As Short
            Public inside_temp As Short
            Public target As Short
            Public heat_temp As Short
            Public cool_temp As Short
            Public temp_out As Short
            Public humidity As Short
            Public humidity_out As Short
            Public target_humidity As Short
            Public daily_feed As Short
            ''' <summary>
            ''' This has no fixed size; Initialize gives it three elements, and CopyDataVer2 reads
            ''' as many shorts as it has elements.
            ''' </summary>
            Public weight() As Short
            Public daily_water As UShort
            <VBFixedArray(27)> Public Outputs() As Byte

            ''' <summary>
            ''' Initialize arrays
            ''' </summary>
            ''' <remarks></remarks>
            Public Sub Initialize()
                ' Bounds 0 to 2 give three weights. A structure cannot initialise array fields
                ' itself, so this must run before CopyData walks weight.Length.
                ReDim weight(2)
                ' Allocates the bounds given by the VBFixedArray attribute, which does not allocate.
                ReDim Outputs(27)
            End Sub
        End Structure

        ''' <summary>
        ''' A structure, so the property a returns a copy of these fields, while the weight array
        ''' inside the copy is still shared.
        ''' </summary>
        Private main_screen As MainScreen_Struct

        ''' <summary>
        ''' The outputs array
        ''' </summary>
        ''' <param name="index">The index of the output</param>
        ''' <value></value>
        ''' <returns>The relay status of the index</returns>
        ''' <remarks></remarks>
        Default Public ReadOnly Property Output(ByVal index As Integer, _
                       ByVal primery As Byte) As RelayStatus
            Get
                ' Any byte value converts to RelayStatus, including values the enum does not name.
                Return CType(main_screen.Outputs(index), RelayStatus)
            End Get
        End Property

        ''' <summary>
        ''' returns the main screen data structure
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property a() As MainScreen_Struct
            Get
                ' Changing fields on the returned value leaves this table's data unchanged, except
                ' for elements of weight, which share one array.
                Return main_screen
            End Get
        End Property

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' The command ID is passed to the base read call to select this table.
            m_intTableCommandID = 50
            ' This must run here so that weight already has three elements when the first CopyData
            ' runs.
            main_screen.Initialize()
        End Sub

        ''' <summary>
        ''' Copy table data from byte array to structure and vise versa
        ''' </summary>
        ''' <param name="data_direction"> data direction DataToStruct (receiving
        ''' data) , or StructToData (sending data)</param>
        ''' <remarks></remarks>
        Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
            ' Only table version 1 is handled, and its layout is in CopyDataVer2. Any other
            ' version leaves the structure as it was.
            If Me.Table_Version = 1 Then
                CopyDataVer2(data_direction)
            End If
        End Sub

        ''' <summary>
        ''' Copy table data from byte array to structure and vise versa
        ''' </summary>
        ''' <param name="data_direction"> data direction DataToStruct (receiving
        ''' data) , or StructToData (sending data)</param>
        ''' <remarks></remarks>
        Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
            Dim i As Integer

            ' Buffer position 0 is not field data. If each call advances index by its field's
            ' size, the record spans 5 + 12*2 + 3*2 + 2 = 37 bytes, at positions 1 to 37.
            Dim index As Integer = 1

            ' Each call consumes the next bytes, so reordering, adding or removing a call shifts
            ' every later field.
            Utilities.ElementConverter(conv_buf, main_screen.vent_level, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.heater, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.cooling, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.alarm, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.pressure_unit, data_direction, index, Me.IsBigEndian)

            Utilities.ElementConverter(conv_buf, main_screen.growth_day, data_direction, index, Me.IsBigEndian)

            Utilities.ElementConverter(conv_buf, main_screen.static_pressure, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.target_pressure, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.inside_temp, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.target, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.heat_temp, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.cool_temp, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.temp_out, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.humidity, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.humidity_out, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.target_humidity, data_direction, index, Me.IsBigEndian)
            Utilities.ElementConverter(conv_buf, main_screen.daily_feed, data_direction, index, Me.IsBigEndian)
            ' The loop count follows weight.Length, so resizing weight in Initialize changes the
            ' record length.
            For i = 0 To main_screen.weight.Length - 1
                Utilities.ElementConverter(conv_buf, main_screen.weight(i), data_direction, index, Me.IsBigEndian)
            Next

            Utilities.ElementConverter(conv_buf, main_screen.daily_water, data_direction, index, Me.IsBigEndian)
        End Sub

        ''' <summary>
        ''' Prepares the datagrid for data display
        ''' </summary>
        ''' <param name="dg_display"> to set the DataGrid Columns Header etc
        ''' </param>
        ''' <returns>true for success</returns>
        ''' <remarks></remarks>
        Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

            ' Reports failure to the caller, because this table defines no grid columns.
            Return False
        End Function

        ''' <summary>
        ''' Sets the Rows number, Columns number
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub SetRowsAndColsNum()

        End Sub

        ''' <summary>
        ''' Converts the data structure to DataTable
        ''' </summary>
        ''' <param name="dg_table">DataTable</param>
        ''' <remarks></remarks>
        Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        End Sub

        ''' <summary>
        ''' Updates the data structure of this table.<BR></BR>
        ''' need to be implemented by the table class
        ''' </summary>
        ''' <param name="dg_table">The DataTable to be converted</param>
        ''' <param name="dg_display">An object that holds the DataGrid and his style</param>
        ''' <param name="AbortTransmit">A flag that tells if there is a problem with 
        ''' the data in the table so the send all data will be aborted if it is true</param>
        ''' <remarks></remarks>
        Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, _
        Optional ByRef AbortTransmit As Boolean = False)

        End Sub

        ''' <summary>
        ''' Validates the new value is within the Min and Max range<BR></BR>
        ''' need to be implemented by the table class
        ''' </summary>
        ''' <param name="row_num"> the row position in the DataTable (and the DataGrid)</param>
        ''' <param name="col_num"> The column position in the DataTable (and the DataGrid)</param>
        ''' <param name="dg_table">The DataTable that holds the value to check</param>
        ''' <remarks></remarks>
        Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, _
           ByRef dg_table As datagridTable)
        End Sub

    End Class


End Class
