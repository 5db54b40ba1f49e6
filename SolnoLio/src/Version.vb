' Holds a controller version record of two unsigned values, com and software, read through the
' cTable machinery and mirrored to a database table. ReadDataAndControlType fills conv_buf from
' the device, CopyData then unpacks that buffer into ver, and the byte properties slice ver for
' display. UpdateDB stores ver as one row of tbl_VERSION. ReadFromDB loads that table into the
' database object, and EditReadDB must follow it to copy row 0 back into ver.
Imports DalnoMex

Public Class Version
    Inherits cTable
    Private ver As Version_Struct
    Public Sub New()
        Me.m_intTableCommandID = 1
        Me.m_enumTableVersion = TableVersion.VersionEntity
        ' Eight bytes: the span that CopyDataVer2 splits between ver.com and ver.software.
        Me.m_intTotalTableDataSize = 8
        Me.m_strTableName = "PB_Display_Test"
    End Sub
    Public ReadOnly Property VerCommMinor() As Byte
        Get
            ' The com word packs revision in bits 0-7, minor in bits 8-15 and major in bits 16-23,
            ' so &H030201 gives major 3, minor 2 and revision 1. Bits 24-31 are not exposed.
            Return CByte((ver.com >> 8) And &HFF)
        End Get
    End Property
    Public ReadOnly Property VerCommMajor() As Byte
        Get
            Return CByte((ver.com >> 16) And &HFF)
        End Get
    End Property
    Public ReadOnly Property VerCommRevision() As Byte
        Get
            Return CByte(ver.com And &HFF)
        End Get
    End Property
    Public ReadOnly Property VerSoftRevision() As Byte
        Get
            ' The software word uses the same byte layout as com.
            Return CByte(ver.software And &HFF)
        End Get
    End Property
    Public ReadOnly Property VerSoftMinor() As Byte
        Get
            Return CByte((ver.software >> 8) And &HFF)
        End Get
    End Property
    Public ReadOnly Property VerSoftMajor() As Byte
        Get
            Return CByte((ver.software >> 16) And &HFF)
        End Get
    End Property
    Public Property TableVersion() As TableVersion
        Get
            Return Me.m_enumTableVersion
        End Get
        Set(ByVal Value As TableVersion)
            Me.m_enumTableVersion = Value
        End Set
    End Property
    Public Function ReadDataAndControlType(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As Short) As Boolean
        Dim data_read As Boolean = False
        Me.m_intControllerID = Primery
        Me.curr_secondery = Secondery
        ' An upper bound equal to the size gives size+1 slots (0..8). A conversion starting at
        ' index 1, as in CopyDataVer2, still has room for all eight bytes.
        ReDim Me.conv_buf(0 To Me.m_intTotalTableDataSize)
        ' Controller ID, command ID, size, offset and table version all go to the inherited
        ' ReadData, and its Boolean is returned unchanged. Calling CopyData is a separate step
        ' that turns conv_buf into ver.
        data_read = Me.ReadData(Me.conv_buf, Primery, Me.m_intTableCommandID, CUShort(Me.m_intTotalTableDataSize), CUShort(offset), Me.m_enumTableVersion)
        Return data_read
    End Function
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Any table version other than VersionEntity leaves ver untouched.
        If (Me.m_enumTableVersion = TableVersion.VersionEntity) Then
            CopyDataVer2(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        With Me
            Dim conv_index As Integer = 1
            ' Both calls share conv_index, which starts at 1, and com is handled before software,
            ' which fixes their order in conv_buf.
            Utilities.ElementConverter(.conv_buf, .ver.com, data_direction, conv_index, Me.IsBigEndian)
            Utilities.ElementConverter(.conv_buf, .ver.software, data_direction, conv_index, Me.IsBigEndian)
        End With
    End Sub
    ''' <summary>
    ''' With an empty body the function returns Boolean's default, False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

    End Function
    Public Overrides Sub SetRowsAndColsNum()
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
    Public Overrides Sub UpdateDB()
        Try
            m_objCollectDatabase.OpenConnection("")
            ' These column names are the keys that EditReadDB reads back.
            m_objCollectDatabase.CreateTable("tbl_VERSION", New String(1) {"_com", "_software"})
            m_objCollectDatabase.InsertIntoDB("tbl_VERSION", New Object(1) {Me.ver.com, Me.ver.software})
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            ' The connection is closed on failure as well, before the exception is rethrown to the
            ' caller.
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub
    Public Overrides Sub ReadFromDB()
        Try
            m_objCollectDatabase.OpenConnection("")
            ' This only loads rows into m_objCollectDatabase; EditReadDB must be called afterwards
            ' to move them into ver.
            m_objCollectDatabase.Read("SELECT * FROM tbl_VERSION")
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub
    Public Overrides Sub EditReadDB()
        Try
            ' Only the first row is used. An empty table makes Rows(0) throw, and that exception
            ' is rethrown.
            Me.ver.com = CType(m_objCollectDatabase.DataTable.Rows(0)("_com"), UInteger)
            Me.ver.software = CType(m_objCollectDatabase.DataTable.Rows(0)("_software"), UInteger)
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
