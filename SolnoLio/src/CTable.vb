Option Explicit On

Imports DalnoMex
Imports ZalviNo

''' <summary>
''' CTable - Abstract class. <br/>
''' Base class for all type of tables.
''' </summary>
''' <remarks></remarks>
''' <summary>
''' Abstract base for every table. The buffer conv_buf is read from the controller or the offline
''' manager, converted by the derived class, and sent back from the same buffer. The table command
''' ID, data size and version fields must be set before any read or transmit.
''' </summary>
Public MustInherit Class cTable : Inherits cUnits

#Region " Vars "
    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' Holds the method that updates the lower grid.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_objUpdateLowerGridMethod As Action(Of Global.DalnoMex.GridProperties)
    ''' <summary>
    ''' Holds flag if to show the lower grid.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_boolShowDownGrid As Boolean
    ''' <summary>
    ''' Holds flag if the table should be refreshed.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_boolRefreshTable As Boolean
    ''' <summary>
    ''' Contains flage if to dispaly up lable.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_boolShowUpLabel As Boolean
    ''' <summary>
    ''' Holds flag if to show venting panel.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_boolShowVentPanel As Boolean

    ''' <summary>
    ''' Holds upper information label text.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_strUpperInfoLabelText As String

    ''' <summary>
    ''' Contains table version.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_enumTableVersion As TableVersion
    ''' <summary>
    ''' Holds the buffer of the current Table.
    ''' </summary>
    ''' <remarks></remarks>
    Protected conv_buf() As Byte

    ''' <summary>
    ''' Contains first table data byte - table ID.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_intTableCommandID As Short

    ''' <summary>
    ''' Size of table data.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_intTotalTableDataSize As Integer

    ''' <summary>
    ''' Holds record size.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_intRecordSize As Long

    ''' <summary>
    ''' Number of columns for current table. 
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_intTableTotalColumns As Integer

    ''' <summary>
    ''' Number of columns to display for current table.
    ''' </summary>
    ''' <remarks>Some colums shows only in SE version.</remarks>
    Protected m_intNumberOFColumnsToDisplay As Integer

    ''' <summary>
    ''' Number of rows for current table.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_intTableTotalRows As Integer
    Protected rows_to_display As Integer
    ''' <summary>
    ''' Contains table caption.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_strTableCaption As String

    ''' <summary>
    ''' Contains the language collection.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Language As LanguageCollection

    ''' <summary>
    ''' Holds two demintions array of datagridtable. <br/>
    ''' Used to hold changes during the trm to bypass the datagrid data compare.
    ''' </summary>
    ''' <remarks></remarks>
    Protected help_array(,) As Object
    Protected m_objCommunicationMessageAssembly As Object
    Protected m_intControllerID As Integer
    Protected curr_secondery As Byte
    Protected enable_column_sorting As Boolean

    ''' <summary>
    ''' Holds parent form object.
    ''' </summary>
    ''' <remarks></remarks>
    Protected parent_form As System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the date format of the table.
    ''' </summary>
    ''' <remarks></remarks>
    Protected date_format As String

    ''' <summary>
    ''' Holds if the columns heder need to be displayed.
    ''' </summary>
    ''' <remarks></remarks>
    Protected _ShowColumnsHeader As Boolean
    Private comm_ver_major As Byte
    Protected data_base As cVelvonoDB
    Private comm_ver_minor As Byte
    Private comm_ver_revision As Byte
    Protected db_TablesPath As String
    Private refresh_flag As Boolean
    Protected _IsBigEndian As Boolean
    ' Set by the AC2000 management tables (AC2000Broiler) for a data upload that nothing in the repo reads.
    Protected m_listStrColumnsCaptionsKeys As List(Of String)
    Protected m_boolConvertDataForUpload As Boolean
    Protected m_intStartColumnIndexForConvertDataForUpload As Integer
    Protected m_intStartRowIndexForConvertDataForUpload As Integer
    Protected _RelatedObjects As New List(Of Object)
    Protected _TableName As String
    Protected _EventManager As DalnoMex.clsEventsManager
    Protected struct_size As Integer
    Protected _BytesToRead As UShort
    Protected m_boolOfflineMode As Boolean
    Protected m_objOfflineManager As Object
#End Region

#Region " Properties "
#Region "Public Abstract"
    ''' <summary>
    ''' Called with Incoming after a read to move conv_buf into the table's structure.
    ''' </summary>
    Public MustOverride Sub CopyData(ByVal data_direction As DataDirection)
    Public MustOverride Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    Public MustOverride Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
    Public MustOverride Sub SetRowsAndColsNum()
    Public MustOverride Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    Public MustOverride Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

#End Region


    Protected m_strTableName As String
    Protected m_strTableLangaugeName As String
    Protected m_objCollectDatabase As cVelvonoDB

    Public ReadOnly Property RefreshTable() As Boolean
        Get
            Return m_boolRefreshTable
        End Get
    End Property
    Public Overridable ReadOnly Property UpperInfoLabelText() As String
        Get
            Return m_strUpperInfoLabelText
        End Get
    End Property

    ''' <summary>
    ''' With no Return, the getter yields the default of GridProperties unless a derived table
    ''' overrides it.
    ''' </summary>
    Public Overridable ReadOnly Property DownGridProperties() As GridProperties
        Get

        End Get
    End Property
    Public Property ShowDownGrid() As Boolean
        Get
            Return m_boolShowDownGrid
        End Get
        Set(ByVal value As Boolean)
            m_boolShowDownGrid = value
        End Set
    End Property
    Public Property UpdateLowerGridMethod() As Action(Of GridProperties)
        Get
            Return m_objUpdateLowerGridMethod
        End Get
        Set(ByVal value As Action(Of GridProperties))
            m_objUpdateLowerGridMethod = value
        End Set
    End Property
    Public ReadOnly Property ShowUpLabel() As Boolean
        Get
            Return m_boolShowUpLabel
        End Get
    End Property
    Public ReadOnly Property ShowVentPanel() As Boolean
        Get
            Return m_boolShowVentPanel
        End Get
    End Property
    Public ReadOnly Property VentPanelProperties() As VentPanelProperties
        Get
            Return m_structVentPanelProperties
        End Get
    End Property
    Public Property RelaysLayout() As Object()
        Get
            Return _RelaysLayout
        End Get
        Set(ByVal value As Object())
            _RelaysLayout = value
        End Set
    End Property
    Public Property RelatedObjects() As List(Of Object)
        Get
            Return _RelatedObjects
        End Get
        Set(ByVal value As List(Of Object))
            _RelatedObjects = value
        End Set
    End Property
    ''' <summary>
    ''' The Int32 value is stored as a TableVersion with no range check.
    ''' </summary>
    Public Property Table_Version() As Int32
        Get
            Return Me.m_enumTableVersion
        End Get
        Set(ByVal Value As Int32)
            Me.m_enumTableVersion = Value
        End Set
    End Property
    Public Overridable Property TableSize() As Integer
        Get
            Return Me.m_intTotalTableDataSize
        End Get

        Set(ByVal Value As Integer)
            Me.m_intTotalTableDataSize = Value
        End Set
    End Property

    Public Property TableCmd() As Short
        Get
            Return Me.m_intTableCommandID
        End Get
        Set(ByVal Value As Short)
            Me.m_intTableCommandID = Value
        End Set
    End Property

    Public Overridable Property TableCaption() As String
        Get
            Return Me.m_strTableCaption
        End Get
        Set(ByVal Value As String)
            Me.m_strTableCaption = Value
        End Set
    End Property
    Public Overridable Property TableName() As String
        Get
            Return m_strTableName
        End Get
        Set(ByVal Value As String)
            m_strTableName = Value
        End Set
    End Property
    Public Overridable Property TableLangaugeName() As String
        Get
            Return m_strTableLangaugeName
        End Get
        Set(ByVal Value As String)
            m_strTableLangaugeName = Value
        End Set
    End Property
    Public Overridable ReadOnly Property ShowColumnsHeader() As Boolean
        Get
            Return _ShowColumnsHeader
        End Get

    End Property

    Public Overridable ReadOnly Property FullTableName() As String
        Get
            Return _TableName
        End Get
    End Property

    ''' <summary>
    ''' Gets the Display number of rows (Only the table.row_count element).
    ''' </summary>
    ''' <value>The Number of rows.</value>
    ''' <returns>Int</returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property TableTotalRows() As Integer
        Get
            Return m_intTableTotalRows
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of columns.
    ''' </summary>
    ''' <value>The number of columns.</value>
    ''' <returns>Int</returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property TableTotalColumns() As Integer
        Get
            Return m_intTableTotalColumns
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of columns for desplaying.
    ''' </summary>
    ''' <value>Number of columns.</value>
    ''' <returns>Int</returns>
    ''' <remarks>Some columns are diplayed only in SE program version.</remarks>
    Public Overridable ReadOnly Property ColumnsToDisplay() As Integer
        Get
            Return m_intNumberOFColumnsToDisplay
        End Get
    End Property

    ''' <summary>
    ''' Gets the date format.
    ''' </summary>
    ''' <value>The date format.</value>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DateFormat() As String
        Get
            Return date_format
        End Get
    End Property
    Public Property RefreshFlag() As Boolean
        Get
            Return refresh_flag
        End Get
        Set(ByVal value As Boolean)
            refresh_flag = value
        End Set
    End Property
    ''' <summary>
    ''' Gets if column sorting is enabled.
    ''' </summary>
    ''' <value>if the table columns can be sorted.</value>
    ''' <returns>Bool</returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property EnableColumnSorting() As Boolean
        Get
            Return enable_column_sorting
        End Get
    End Property
    ''' <summary>
    ''' Gets or seets the table language object.
    ''' </summary>
    ''' <value>The language object.</value>
    ''' <returns>LanguageCollection object.</returns>
    ''' <remarks></remarks>
    Public Property LangCollection() As LanguageCollection
        Get
            Return Language
        End Get
        Set(ByVal value As LanguageCollection)
            Language = value
        End Set
    End Property
    Public Overridable ReadOnly Property InnerDataGridDisplay() As datagridDisplay
        Get
            Return Nothing
        End Get
    End Property
    Public Overridable ReadOnly Property InnerDataGridTable() As datagridTable
        Get
            Return Nothing
        End Get
    End Property
    Protected m_boolUseGraph As Boolean
    Public Property EnableDisableGraph() As Boolean
        Get
            Return m_boolUseGraph
        End Get
        Set(ByVal Value As Boolean)
            m_boolUseGraph = Value
        End Set
    End Property
    Protected m_objChart As Chart
    Public Property ChartObj() As Chart
        Get
            Return m_objChart
        End Get
        Set(ByVal Value As Chart)
            m_objChart = Value
        End Set
    End Property

    Protected m_intGrowthDay As Short
    Public Property GrowthDay() As Short
        Get
            Return m_intGrowthDay
        End Get
        Set(ByVal value As Short)
            m_intGrowthDay = value
        End Set
    End Property
    Protected _CyroTixVerMajor As Integer
    Protected _CyroTixVerMinor As Integer
    Protected _CyroTixVerRevision As Integer
    Public Property IsBigEndian() As Boolean
        Get
            Return _IsBigEndian
        End Get
        Set(ByVal Value As Boolean)
            _IsBigEndian = Value
        End Set
    End Property
    ''' <summary>
    ''' Property of the controller ID
    ''' </summary>
    ''' <value></value>
    ''' <returns>stores the value of the ID in m_intControllerID</returns>
    ''' <remarks></remarks>
    Public Property DeviceID() As Integer
        Get
            Return m_intControllerID
        End Get
        Set(ByVal Value As Integer)
            m_intControllerID = Value
        End Set
    End Property
    ''' <summary>
    ''' This function updates the event manager object to send the events of this table instance
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property EventManager() As DalnoMex.clsEventsManager
        Set(ByVal Value As DalnoMex.clsEventsManager)
            _EventManager = Value
        End Set
    End Property
    Protected _controllerTableAccessLevel As DalnoMex.ControllerTableFunctionalityType
    Public ReadOnly Property TableFunctionalityType() As DalnoMex.ControllerTableFunctionalityType
        Get
            Return _controllerTableAccessLevel
        End Get
    End Property
    Protected enable_send_to As Boolean
    Public ReadOnly Property EnableSendTo() As Boolean
        Get
            Return enable_send_to
        End Get
    End Property
    Protected select_last_row As Boolean
    Public ReadOnly Property SelectLastRow() As Boolean
        Get
            Return select_last_row
        End Get
    End Property

    Protected db_exceptions As cVelvonoDB
    Public Property DbExceptions() As cVelvonoDB
        Get
            Return db_exceptions
        End Get
        Set(ByVal Value As cVelvonoDB)
            db_exceptions = Value
        End Set
    End Property

    Private exception_values_file As String
    Public Property ExceptionValuesFile() As String
        Get
            Return exception_values_file
        End Get
        Set(ByVal Value As String)
            exception_values_file = Value
        End Set
    End Property
    Public Property CommunicationMessageAssembly() As Object
        Get
            Return m_objCommunicationMessageAssembly
        End Get
        Set(ByVal Value As Object)
            m_objCommunicationMessageAssembly = Value
        End Set
    End Property

#Region "Settings functions"
    Public Overridable Property ScaleMode() As ScaleMode
        Get
            Return m_enumScaleMode
        End Get
        Set(ByVal Value As ScaleMode)
            m_enumScaleMode = Value
        End Set
    End Property
#End Region

    Public Property OfflineMode() As Boolean
        Get
            Return m_boolOfflineMode
        End Get
        Set(ByVal value As Boolean)
            m_boolOfflineMode = value
        End Set
    End Property
    Public Property OfflineManager() As Object
        Get
            Return m_objOfflineManager
        End Get
        Set(ByVal value As Object)
            m_objOfflineManager = value
        End Set
    End Property

#End Region


    Protected m_enumScaleMode As ScaleMode

    Private _SyncLockObj As New Object
#Region "Settings functions"
    Public Overridable Function ReadData(ByRef buffer() As Byte, ByVal Primary As Byte, ByVal TableCommand As Byte, ByVal TableSize As UShort, ByVal Offset As UShort, ByVal TableVersion As TableVersion) As Boolean
        Dim bRes As Boolean = False
        Me.m_intControllerID = Primary
        ' VB ReDim takes the upper bound, so the buffer has TableSize + 1 bytes; for TableSize 100
        ' it holds 101 bytes. Every ReDim of a table buffer in this class follows the same rule.
        ReDim buffer(TableSize)
        If m_boolOfflineMode Then
            ' The offline path returns straight away. It does not pass Offset and never writes the
            ' XML buffer log.
            Return m_objOfflineManager.ReadData(buffer, Primary, TableCommand, TableSize, TableVersion, m_enumScaleMode)
        End If
        bRes = Me.m_objCommunicationMessageAssembly.ReadMessage(buffer, Primary, TableCommand, TableSize, Offset, TableVersion, Me.m_intRecordSize)
        If bRes Then
            If Utilities.SaveControllerBuffer() Then
                Dim tableDesc As String
                tableDesc = Language(TableName)
                ' When the language lookup gives "---", the raw table name is used as the
                ' description in the log.
                If tableDesc = "---" Then
                    tableDesc = Me.TableName
                End If
                DalnoMex.Utilities.SaveBufferToXml(buffer, TableCommand, TableSize, DataDirection.Incoming.ToString, tableDesc, Primary)
            End If
        End If
        Return bRes
    End Function
    ''' <summary>
    ''' Reads data of abstract table implementation
    ''' </summary>
    ''' <param name="Primary"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function ReadAlarm(ByVal Primary As Byte) As Boolean
        Dim bRes As Boolean = False
        Me.m_intControllerID = Primary
        ReDim conv_buf(Me.m_intTotalTableDataSize)
        If m_boolOfflineMode Then
            Return Me.m_objOfflineManager.ReadData(conv_buf, Primary, Me.m_intTableCommandID, Me.m_intTotalTableDataSize, Me.m_enumTableVersion, m_enumScaleMode)
        End If
        ' Alarms are always read from offset 0.
        bRes = Me.m_objCommunicationMessageAssembly.ReadMessage(conv_buf, Primary, Me.m_intTableCommandID, Me.m_intTotalTableDataSize, 0, Me.m_enumTableVersion, Me.m_intRecordSize, True)
        Return bRes
    End Function

    ''' <summary>
    ''' Reads data of abstract table implementation
    ''' </summary>
    ''' <param name="Primary"></param>
    ''' <returns></returns>
    ''' <remarks>read data from controller</remarks>

    Public Overridable Function ReadMainScreen(ByVal Primary As Byte, ByVal ReloadProtocolConfig As Boolean) As Boolean
        Dim bRes As Boolean = False
        Me.m_intControllerID = Primary
        ReDim conv_buf(Me.m_intTotalTableDataSize)
        If m_boolOfflineMode Then
            Return Me.m_objOfflineManager.ReadData(conv_buf, Primary, Me.m_intTableCommandID, Me.m_intTotalTableDataSize, Me.m_enumTableVersion, m_enumScaleMode)
        End If
        ' Always reads from offset 0, and passes the reload flag on to the message assembly.
        bRes = Me.m_objCommunicationMessageAssembly.ReadMessage(conv_buf, Primary, Me.m_intTableCommandID, Me.m_intTotalTableDataSize, 0, Me.m_enumTableVersion, Me.m_intRecordSize, False, ReloadProtocolConfig)
        Return bRes
    End Function

    ''' <summary>
    ''' Reads one block of the main screen (the Platinum controller class of CyroTix reads it block by
    ''' block) into conv_buf at its offset; NackTimeout when the controller did not answer.
    ''' </summary>
    Public Function ReadMainScreen(ByVal BlockSize As Integer, ByVal BlockOffset As Integer) As Communication.ProtocolError
        If conv_buf Is Nothing OrElse conv_buf.Length <= m_intTotalTableDataSize Then ReDim conv_buf(m_intTotalTableDataSize)
        ' Offline, every block comes from the whole buffer the offline manager saved.
        If m_boolOfflineMode Then
            If m_objOfflineManager.ReadData(conv_buf, CByte(m_intControllerID), m_intTableCommandID, m_intTotalTableDataSize, m_enumTableVersion, m_enumScaleMode) Then Return Communication.ProtocolError.None
            Return Communication.ProtocolError.NackTimeout
        End If
        Dim byteArrayBlock(BlockSize) As Byte
        If Not Me.m_objCommunicationMessageAssembly.ReadMessage(byteArrayBlock, CByte(m_intControllerID), m_intTableCommandID, CUShort(BlockSize), CUShort(BlockOffset), CByte(m_enumTableVersion)) Then
            Return Communication.ProtocolError.NackTimeout
        End If
        Array.Copy(byteArrayBlock, 1, conv_buf, BlockOffset + 1, BlockSize)
        Return Communication.ProtocolError.None
    End Function
    Public Overridable Function ReadData(ByVal Primary As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        Dim bRes As Boolean = False
        Dim strTableDesc As String

        Me.m_intControllerID = Primary
        Me.curr_secondery = Secondery
        ReDim Me.conv_buf(Me.m_intTotalTableDataSize)

        If (m_boolOfflineMode = True) Then
            Return m_objOfflineManager.ReadData(conv_buf, Primary, Me.m_intTableCommandID, Me.m_intTotalTableDataSize, Me.m_enumTableVersion, m_enumScaleMode)
        End If

        bRes = Me.m_objCommunicationMessageAssembly.ReadMessage(conv_buf, Primary, Me.m_intTableCommandID, Me.m_intTotalTableDataSize, offset, Me.m_enumTableVersion, Me.m_intRecordSize)
        If bRes Then
            If Utilities.SaveControllerBuffer() Then
                strTableDesc = Language(TableName)
                If strTableDesc = "---" Then
                    strTableDesc = Me.TableName
                End If
                DalnoMex.Utilities.SaveBufferToXml(Me.conv_buf, Me.m_intTableCommandID, Me.m_intTotalTableDataSize, DataDirection.Incoming.ToString, strTableDesc, Primary)
            End If
        End If
        Return bRes
    End Function
    Public Overridable Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal bytes_to_read As UShort, ByVal offset As UShort) As Boolean
        Dim bRes As Boolean = False
        Dim strTableDesc As String
        ' A Static local in an instance method lives as long as this table object. It keeps its
        ' value across calls, so the main screen buffer is logged only after the first successful
        ' read of each instance.
        Static bHasFlag As Boolean = True

        m_intControllerID = Primery
        Me.curr_secondery = Secondery
        ReDim conv_buf(bytes_to_read)
        If m_boolOfflineMode = True Then
            Return m_objOfflineManager.ReadData(conv_buf, Primery, Me.m_intTableCommandID, bytes_to_read, Me.m_enumTableVersion, m_enumScaleMode)
        End If

        bRes = Me.m_objCommunicationMessageAssembly.ReadMessage(conv_buf, Primery, Me.m_intTableCommandID, bytes_to_read, offset, Me.m_enumTableVersion, Me.m_intRecordSize)
        If bRes Then
            If Utilities.SaveControllerBuffer() Then
                strTableDesc = Language(TableName)
                ' The check is on the untranslated table name, and the main screen log is written
                ' under that raw name rather than the translated description.
                If TableName = "MAIN SCREEN" Then
                    If bHasFlag Then
                        bHasFlag = False
                        ' The log always records m_intTotalTableDataSize as the size, even when
                        ' bytes_to_read is different.
                        DalnoMex.Utilities.SaveBufferToXml(Me.conv_buf, Me.m_intTableCommandID, Me.m_intTotalTableDataSize, DataDirection.Incoming.ToString, Me.TableName, Primery)
                    End If
                Else
                    DalnoMex.Utilities.SaveBufferToXml(Me.conv_buf, Me.m_intTableCommandID, Me.m_intTotalTableDataSize, DataDirection.Incoming.ToString, strTableDesc, Primery)
                End If
            End If
        End If
        Return bRes
    End Function

    ''' <summary>
    ''' The forms without a secondary address read and send through secondary 0.
    ''' </summary>
    Public Overridable Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        Return Me.ReadData(Primary, CByte(0), offset)
    End Function
    ''' <summary>
    ''' The whole table from offset 0 (the Platinum controller class, CyroTix, reads so).
    ''' </summary>
    Public Function ReadData(ByVal Primary As Byte) As Boolean
        Return Me.ReadData(Primary, CUShort(0))
    End Function
    Public Overridable Function ReadData(ByVal Primary As Byte, ByVal bytes_to_read As UShort, ByVal offset As UShort) As Boolean
        Return Me.ReadData(Primary, CByte(0), bytes_to_read, offset)
    End Function
    Public Overridable Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        Return Me.TransmitData(Primery, CByte(0), offset)
    End Function
    Public Overridable Function TransmitData(ByRef conv_buf() As Byte, ByVal Primery As Byte, ByVal Table_Type As Byte, ByVal Table_Version As TableVersion, ByVal m_intTotalTableDataSize As UInt16, ByVal offset As UInt16, ByVal Request As Byte) As Boolean
        Return Me.TransmitData(conv_buf, Primery, CByte(0), Table_Type, Table_Version, m_intTotalTableDataSize, offset, Request)
    End Function
    Public Overridable Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        Dim bRes As Boolean = False
        Me.m_intControllerID = Primery
        Me.curr_secondery = Secondery
        'Create the buffer only when it does not exist yet.
        If Me.conv_buf Is Nothing Then
            ReDim Me.conv_buf(Me.m_intTotalTableDataSize)
        End If

        bRes = Me.m_objCommunicationMessageAssembly.TransmitMessage(Me.conv_buf, Primery, Me.m_intTableCommandID, Me.m_intTotalTableDataSize, offset, Me.m_enumTableVersion, Me.m_intRecordSize)
        Return bRes
    End Function
    ''' <summary>
    ''' Inside this overload conv_buf, Table_Version and m_intTotalTableDataSize are the parameters
    ''' and hide the fields of the same name. Only m_intRecordSize comes from the instance.
    ''' </summary>
    Public Overridable Function TransmitData(ByRef conv_buf() As Byte, ByVal Primery As Byte, ByVal Secondery As Byte, ByVal Table_Type As Byte, ByVal Table_Version As TableVersion, ByVal m_intTotalTableDataSize As UInt16, ByVal offset As UInt16, ByVal Request As Byte) As Boolean
        Dim bRes As Boolean = False
        Me.m_intControllerID = Primery
        Me.curr_secondery = Secondery

        bRes = Me.m_objCommunicationMessageAssembly.TransmitMessage(conv_buf, Primery, Table_Type, m_intTotalTableDataSize, offset, Table_Version, Me.m_intRecordSize)
        Return bRes
    End Function
    Protected m_objGetTableSizeAndVersion As FuncGetTableSizeAndVersion
    ''' <summary>
    ''' The controller's lookup of a command's size and version, handed on by the preferences.
    ''' </summary>
    Public Property GetTableSizeAndVersion() As FuncGetTableSizeAndVersion
        Get
            Return m_objGetTableSizeAndVersion
        End Get
        Set(ByVal value As FuncGetTableSizeAndVersion)
            m_objGetTableSizeAndVersion = value
        End Set
    End Property
    ''' <summary>
    ''' Sets the table size and version of this command from the lookup. False when no lookup is
    ''' set or it knows no size for the command.
    ''' </summary>
    Protected Function GetCommandSize() As Boolean
        Dim intVersion As Integer = m_enumTableVersion
        Dim intSize As Integer = 0
        If m_objGetTableSizeAndVersion Is Nothing Then Return False
        m_objGetTableSizeAndVersion(m_intTableCommandID, intVersion, intSize)
        If intSize <= 0 Then Return False
        m_enumTableVersion = intVersion
        m_intTotalTableDataSize = intSize
        Return True
    End Function
    Public Function TransmitAll() As Boolean
        ' Sends the whole buffer starting at offset 0, using the fields as they stand.
        Return Me.m_objCommunicationMessageAssembly.transmit_all(Me.conv_buf, Me.m_intTableCommandID, Me.m_enumTableVersion, Me.m_intTotalTableDataSize, 0)
    End Function

#End Region
#Region "Init Values"
    Private m_intTotalBytesForTable As Integer
    Protected _RelaysLayout() As Object
    Protected m_structVentPanelProperties As VentPanelProperties
    ''' <summary>
    ''' Inititalzie table preferences values.
    ''' </summary>
    ''' <param name="TablePreferncesSet"></param>
    ''' <remarks></remarks>
    Public Overridable Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim i As Integer

        If TablePreferncesSet IsNot Nothing Then
            SetPreferencesValues(TablePreferncesSet)
        End If
        'Calculate the total data size in bytes of the table and any table from the loop
        m_intTotalBytesForTable = Me.m_intTotalTableDataSize

        ' On Nothing or an empty list, _RelatedObjects keeps whatever value it already had.
        If RelatedObjects Is Nothing Then
            Exit Sub
        ElseIf RelatedObjects.Count = 0 Then
            Exit Sub
        End If

        Me._RelatedObjects = RelatedObjects
        If _RelatedObjects.Count > 0 Then
            For i = 0 To _RelatedObjects.Count - 1
                ' Late bound: every related object must expose a TableSize property.
                Me.m_intTotalBytesForTable += _RelatedObjects(i).TableSize
            Next
        End If

    End Sub
    ''' <summary>
    ''' This function sets the table room variables values from the given table preference object
    ''' </summary>
    ''' <param name="TablePreferncesSet"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub SetPreferencesValues(ByVal TablePreferncesSet As Object)
        Dim i As Integer
        Dim ProbValue As Object
        Dim FieldsList As System.Reflection.FieldInfo()
        Dim ClassMemberProperty As System.Reflection.PropertyInfo
        Dim ClassMethodInfo As System.Reflection.MethodInfo
        Dim ArrayCounter As Integer

        'Loop on the run time type fields of table PreferncesSet
        FieldsList = TablePreferncesSet.GetType().GetFields()
        For i = 0 To FieldsList.Length - 1
            'Loop on properties of the table class comparing names with the table preference object fields names 
            For Each ClassMemberProperty In Me.GetType.GetProperties

                'Get the setter of the table class property involved
                ClassMethodInfo = ClassMemberProperty.GetSetMethod

                ' The setter is fetched for every property before the names are compared, so
                ' ClassMethodInfo is only meaningful inside this If.
                If ClassMemberProperty.Name.ToUpper = FieldsList(i).Name.ToUpper Then
                    Try
                        'Get the value of the requested field inside the table preference object
                        ProbValue = FieldsList(i).GetValue(TablePreferncesSet)
                        If ProbValue IsNot Nothing Then
                            ArrayCounter = 0
                            If ProbValue.GetType().IsArray Then
                                For tmpIdx As Integer = 0 To ProbValue.length - 1
                                    ' Late-bound indexing and .length on ProbValue depend on
                                    ' Option Strict being off.
                                    If ProbValue(tmpIdx) Is Nothing Then
                                        ArrayCounter = ArrayCounter + 1
                                    End If
                                Next
                                'Skip this preference when all of its array items are still nothing
                                If ArrayCounter = ProbValue.length Then
                                    ' This leaves only the inner property loop and moves on to the
                                    ' next field. An empty array counts as all Nothing (0 = 0), so
                                    ' it is skipped as well.
                                    Exit For
                                End If
                            End If

                            If ClassMethodInfo IsNot Nothing Then
                                'Execute the setter of the property
                                ClassMethodInfo.Invoke(Me, New Object() {ProbValue})
                            End If
                        End If

                    Catch oException As Exception
                        ' A failed setter is only logged. The remaining fields are still applied.
                        Utilities.WriteErrorToFile("CTable", "SetPreferencesValues", 0, 1, "While try to invoke " & ClassMemberProperty.Name & " the follow error occurred: " & ControlChars.NewLine & oException.ToString)

                    End Try
                End If
            Next
        Next

    End Sub

#End Region
#Region " Help Functions "
    Public Sub UpdateHelpArray(ByVal dg_table As datagridTable)
        ' The array is sized from the cached row and column counts, not from dg_table. Those
        ' counts must match the table, or the copy stops short or indexes past its end.
        ReDim help_array(m_intTableTotalRows - 1, m_intTableTotalColumns - 1)
        Dim i, j As Integer

        For i = 0 To m_intTableTotalRows - 1
            For j = 0 To m_intTableTotalColumns - 1
                help_array(i, j) = dg_table(i, j)
            Next
        Next
    End Sub

    Public Sub UpdateHelpArray(ByVal table As DataTable)
        ReDim help_array(table.Rows.Count - 1, table.Columns.Count - 1)
        Dim i, j As Integer

        For i = 0 To table.Rows.Count - 1
            For j = 0 To table.Columns.Count - 1
                help_array(i, j) = table.Rows(i)(j)
            Next
        Next
    End Sub

    Public Sub UpdateHelpArray(ByVal dgv As DataGridView)
        ReDim help_array(dgv.RowCount - 1, dgv.ColumnCount - 1)
        Dim i, j As Integer

        For i = 0 To dgv.RowCount - 1
            For j = 0 To dgv.ColumnCount - 1
                ' DataGridView.Item takes (column, row), the reverse of help_array(row, column).
                help_array(i, j) = dgv.Item(j, i).Value
            Next
        Next
    End Sub
#End Region
#Region "Display datagrid data"
    Public Overridable Sub AddRowsAndColumnsToDatatable(ByRef dg_table As datagridTable)
        dg_table.AddColumns(m_intTableTotalColumns)
        dg_table.AddRows(Me.m_intTableTotalRows)

    End Sub

    ''' <summary>
    ''' Chcks the object attempted flag and call read if TRUE updates Datatable and DataGrid.
    ''' </summary>
    ''' <param name="dg_table">datagrjidTable object</param>
    ''' <remarks>Raises the refresh complete event when done.</remarks>
    Public Overridable Sub DoRefresh(ByRef dg_table As datagridTable)
        ' Does nothing unless the refresh flag is set.
        If m_boolRefreshTable = False Then Exit Sub
        ' Order matters. The own buffer and the related tables are read first, then CopyData fills
        ' the structure, then the grid is rebuilt from it. The read results are not checked here.
        Me.ReadData(CByte(Me.m_intControllerID), Me.curr_secondery, 0)
        ' A table initialized without related objects has an empty list and reads none.
        ReadRelatedTables()
        Me.CopyData(DataDirection.Incoming)
        Me.ConvertDataFromStructureToDataTable(dg_table)
        If Not m_objChart Is Nothing Then
            If m_objChart.RealTimeData Then
                RefreshChart(dg_table)
            End If
        End If
        ' Needs EventManager to have been assigned before a refresh.
        Me._EventManager.Raise_Event(clsEventsManager.Events.RefreshComplete, Nothing)
    End Sub
    Protected Overridable Sub RefreshChart(ByVal dg_table As datagridTable)

    End Sub
    Protected Overridable Sub SetVentPanelProperties()

    End Sub
    Public Overridable Sub Set_LablesAndPanels(ByRef AdditionalControls() As Object)

    End Sub
    Public Overridable Function DisplayDataGrid(ByRef dg_display As datagridDisplay, ByVal dg_table As datagridTable) As Boolean
        Return True
    End Function
#End Region
    Public Overridable Function LoadSettingValueValidation() As Boolean
        Return True
    End Function
    Public Overridable Sub SetDateFormat()
        ' The history tables call this from their constructors, before the preferences set
        ' Language. Spanish gets a year-first numeric date; every other language (or none yet)
        ' gets day, abbreviated month name, year.
        If Language IsNot Nothing AndAlso Language.langIndex = Lang.Spanish Then
            date_format = "{0:yyyy-M-dd}"
        Else
            date_format = "{0:dd-MMM-yyyy}"
        End If
    End Sub
    ''' <summary>
    ''' Holds the table name in the database
    ''' </summary>
    ''' <remarks></remarks>
    Protected _tableNameInDatabase As String
    Protected _RNPobj As Communication.MessageAssembly

    Public Sub UpdateXmlSettingsFile(ByVal file_path As String)
        Dim buff_str As String

        ' Converts the whole buffer to hex, including the extra trailing byte from ReDim.
        buff_str = Utilities.BytesToHex(Me.conv_buf)
        Utilities.WriteValueToDataTag(m_intTableCommandID, buff_str, file_path)
    End Sub
    Public Function UpdateXmlSettingsFile(ByVal file_path As String, ByVal controller_info As Object) As Boolean
        Dim buff_str As String
        Try
            buff_str = Utilities.BytesToHex(Me.conv_buf)
            ' The caller's controller_info is passed on late bound. In the Catch it must also
            ' expose ControllerID.
            Return Utilities.WriteValueToDataTag(Language(TableName).ToString, m_intTableCommandID, m_enumTableVersion, m_intTotalTableDataSize, buff_str, file_path, controller_info)

        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "UpdateXmlSettingsFile", controller_info.ControllerID, TableCmd, ex.ToString)
            Return False
        End Try

    End Function
    Public Function ConvertTableBufferToHexString() As String
        Try
            Dim buff_str As String
            buff_str = Utilities.BytesToHex(Me.conv_buf)
            Return buff_str
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "GetTableBufferAsHexString", 0, TableCmd, ex.ToString)
            ' On failure this returns the text "False", not an empty string.
            Return CStr(False)
        End Try

    End Function
    Public Sub LoadTableFromXml(ByVal file_path As String)
        Dim buff_str As String

        buff_str = Utilities.ReadDataTagValue(m_intTableCommandID, file_path)
        ' Replaces the buffer with the decoded bytes. Its length comes from the file, not from the
        ' table size.
        Me.conv_buf = Utilities.HexToBytes(buff_str)
    End Sub

    Public Sub ConvertSettingHexStringToByteBuffer(ByVal str_hex As String)
        ' The buffer length follows the hex string, not m_intTotalTableDataSize.
        Me.conv_buf = Utilities.HexToBytes(str_hex)
    End Sub

    Public Overridable Sub CreateTableInDB()

    End Sub

    Public Overridable Sub UpdateDB()

    End Sub

    Public Overridable Sub UpdateDB(ByVal collect_last_index As Integer)

    End Sub

    Public Overridable Sub UpdateDB(ByVal Delete_old_table As Boolean)

    End Sub

    Public Overridable Sub ReadFromDB()

    End Sub

    Public Overridable Sub ReadFromDB(ByVal read_query As String, ByVal db_file As String)

    End Sub

    Public Overridable Sub EditReadDB()

    End Sub

    Public Overridable Sub RedimBuffer()
        Try
            ' Same upper-bound rule: the buffer gets m_intTotalTableDataSize + 1 bytes. Any error
            ' is rethrown unchanged.
            ReDim Me.conv_buf(CInt(Me.m_intTotalTableDataSize))
        Catch ex As Exception

            Throw
        End Try
    End Sub
    Public Overridable Sub ReadRelatedTables(ByRef Status As Object)
        Dim Flag As Boolean
        Dim i As Integer
        ' The lock covers the whole loop and every status update.
        SyncLock _SyncLockObj
            Flag = True
            If Flag Then
                For i = 0 To _RelatedObjects.Count - 1
                    ' CByte throws OverflowException when the controller ID is outside 0–255.
                    ' Related tables are always read with secondary 0 and offset 0.
                    Flag = CType(_RelatedObjects(i), cTable).ReadData(CByte(m_intControllerID), 0, 0)
                    If Flag Then
                        CType(_RelatedObjects(i), cTable).CopyData(DataDirection.Incoming)
                    Else
                        ' Stops at the first table that fails. Tables earlier in the list have
                        ' already had CopyData applied. Any failed read is reported as
                        ' ControllerNotInstalled.
                        Status = CommunicationStatus.ControllerNotInstalled
                        Exit Sub
                    End If
                Next

            End If

            ' Reached only when every related table was read, or when the list is empty.
            Status = CommunicationStatus.ReceivedAll
        End SyncLock

    End Sub

    ''' <summary>
    ''' Reads all related tables objects
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function ReadRelatedTables() As Boolean
        Dim bTempRes As Boolean = True
        Dim i As Integer
        Dim ErrorMessage As String
        If bTempRes Then
            For i = 0 To _RelatedObjects.Count - 1
                Try
                    bTempRes = CType(_RelatedObjects(i), cTable).ReadData(CByte(m_intControllerID), 0, 0)

                    If bTempRes Then
                        CType(_RelatedObjects(i), cTable).CopyData(DataDirection.Incoming)
                    Else
                        ErrorMessage = "Failed to read related table " + _RelatedObjects(i).ToString + "(#" & i & " in the list)"
                        ' Late bound: the related object must expose TableCmd.
                        Utilities.WriteErrorToFile("cTable", "ReadRelatedTables", m_intControllerID, _RelatedObjects(i).TableCmd, ErrorMessage)
                        Return False

                    End If
                Catch ex As Exception
                    ' The exception is logged with this table's command, not the related table's.
                    Utilities.WriteErrorToFile("cTable", "ReadRelatedTables", m_intControllerID, TableCmd, ToString + ":" + ex.ToString)
                    Return False
                End Try
            Next
        End If

        Return True

    End Function

    ''' <summary>
    ''' Stub that always returns True. Derived tables replace it.
    ''' </summary>
    Public Overridable Function ReadRelatedTables(ByVal SetStatusOnly As Boolean) As Boolean
        Return True
    End Function

    Public Overridable Sub UpdateVariables(ByRef temp_unit As TempUnits, ByRef weight_unit As WeightUnits, ByRef pressure_unit As PressureUnits, ByRef capacity_unit As CapcityUnits, ByRef length_unit As LengthUnits, ByRef speed_unit As SpeedUnits, ByRef growing_zones As Byte, ByRef weather_station_number As Byte, ByRef rain_unit As RainUnits)

    End Sub
    Public Overridable Sub UpdateVariables(ByRef temp_unit As TempUnits, ByRef weight_unit As WeightUnits, ByRef pressure_unit As PressureUnits, ByRef capacity_unit As CapcityUnits, ByRef length_unit As LengthUnits, ByRef speed_unit As SpeedUnits, ByRef growing_zones As Byte, ByRef weather_station_number As Byte, ByRef rain_unit As RainUnits, ByRef param1 As Object, ByRef param2 As Object, ByRef param3 As Object)

    End Sub
    Public Overridable Sub UpdateVariables(ByRef paramsList() As Object)

    End Sub
    Public Overridable Sub UpdateVariables(ByRef param As Byte)

    End Sub
    Public Overridable Sub UpdateVariables(ByRef param As Single)

    End Sub
    Public Overridable Sub UpdateVariables(ByRef param_array() As Byte)

    End Sub
    Public Overridable Sub UpdateVariables(ByRef VariablesList As List(Of Object))

    End Sub
    Public Overridable Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return False
    End Function
    Public Overridable Sub OpenHelpFile(ByVal file_path As String, ByVal ctrl As System.Windows.Forms.Control)

    End Sub
    Public Overridable Sub Remove_Handler()

    End Sub
    ''' <summary>
    ''' Declare object as Nothing before remove
    ''' </summary>
    ''' <param name="objNamesToRemove">List of object names to destroy and remove from the list</param>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveUnUsedRelatedTables(ByVal ParamArray objNamesToRemove() As String)
        Dim i As Integer, j As Integer
        For j = 0 To objNamesToRemove.Length - 1
            For i = 0 To _RelatedObjects.Count - 1
                If _RelatedObjects(i).GetType.Name = objNamesToRemove(j) Then
                    _RelatedObjects(i) = Nothing
                    _RelatedObjects.RemoveAt(i)
                    ' Leaving right after RemoveAt keeps the shifted indexes from being used. A
                    ' second object of the same type stays in the list unless its name is passed
                    ' again.
                    Exit For
                End If
            Next
        Next
    End Sub

    Public Overridable Sub RegisterForGridEvents(ByRef TableGridEventListObject As System.Collections.Generic.List(Of TableGridEventsHandlerDefinition))

    End Sub
End Class
