Imports DalnoMex
Imports AC2000_Broiler

''' <summary>
''' Reads the controller's current feed cycle day, which is stored as one Single.
''' </summary>
Public Class FeedCycle
    Inherits InstSystemVariables

    ''' <summary>
    ''' A Single takes 4 bytes, matching the table size set in the constructor.
    ''' </summary>
    Dim _Cycle As Single

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The table data is one 4-byte Single.
        m_intTotalTableDataSize = 4
    End Sub

    ''' <summary>
    ''' returns the actual cycle day
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CycleDay() As Integer
        Get
            ' CInt rounds halves to even, so 2.5 gives 2 and 3.5 gives 4.
            Return CInt(_Cycle)
        End Get
    End Property

    ''' <summary>
    ''' Reads data using the communication
    ''' </summary>
    ''' <param name="Primery"></param>
    ''' <param name="Secondery"></param>
    ''' <param name="offset"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean

        m_intControllerID = Primery

        curr_secondery = Secondery

        ' Len of a Single is 4, so the buffer has indices 0 to 4. Slot 0 stays unused because
        ' CopyData starts at 1.
        ReDim conv_buf(Len(_Cycle))

        ' Whatever offset the caller passes, the read always uses 204.
        offset = 204


        ' Requests 4 bytes for this table's command ID and version.
        If MyBase.ReadData(conv_buf, Primery, m_intTableCommandID, Len(_Cycle), offset, Table_Version) Then

            Return True

        Else

            Return False

        End If

    End Function


    ''' <summary>
    ''' Copy table data from byte array to structure and vise versa
    ''' </summary>
    ''' <param name="data_direction"> data direction DataToStruct (receiving data) , or StructToData (sending data)</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Starts at 1 to match the buffer's unused slot 0.
        Dim index As Integer = 1

        Utilities.ElementConverter(conv_buf, _Cycle, data_direction, index, Me.IsBigEndian)

    End Sub

    ''' <summary>
    ''' Prepares the datagrid for data display
    ''' </summary>
    ''' <param name="dg_display"> to set the DataGrid Columns Header etc</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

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
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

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
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, _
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
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    End Sub

End Class
