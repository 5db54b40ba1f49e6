' Handles the six-byte version record of older controllers, and a structure that decodes packed
' alarm words. VersionOld follows the same sequence as Version: ReadDataAndControlType fills
' conv_buf, CopyData unpacks it into ver according to the table version, and ver moves through
' tbl_VERSION with UpdateDB, ReadFromDB and EditReadDB. NetAlarm_Struct reads one info word that
' holds the alarm count and active flags, plus five alarm words that hold code and attribute
' bytes. It then builds alarm text from LangCollection.
Imports DalnoMex

Public Class VersionOld
    Inherits cTable
    Private ver As VersionOld_Struct
    Public Sub New()
        Me.m_intTableCommandID = 1
        Me.m_enumTableVersion = TableVersion.VersionOld
        ' Six bytes: a com value that EditReadDB casts to UShort, followed by a software value
        ' cast to UInteger.
        Me.m_intTotalTableDataSize = 6
        Me.m_strTableName = "PB_Display_Test"
    End Sub
    Public ReadOnly Property VerCommMinor() As Byte
        Get
            Dim b As Byte = 0
            ' In this layout the low byte of com is the minor number, whereas the newer layout
            ' keeps the revision in bits 0-7.
            b = CByte(Me.ver.com And &HFF)
            Return b
        End Get
    End Property
    Public ReadOnly Property VerCommMajor() As Byte
        Get
            Dim b As Byte = 0
            ' Major takes bits 8-14 only, because the mask drops bit 15; com &H8305 gives major 3
            ' and minor 5.
            b = CByte((CUShort(Me.ver.com >> 8)) And &H7F)
            Return b
        End Get
    End Property
    Public ReadOnly Property VerCommRevision() As Byte
        Get
            ' This layout carries no com revision, so 0 is returned.
            Return 0
        End Get
    End Property
    Public ReadOnly Property VerSoftRevision() As Byte
        Get
            Dim b As Byte = 0
            b = CByte(Me.ver.software And &HFF)
            Return b
        End Get
    End Property
    Public ReadOnly Property VerSoftMinor() As Byte
        Get
            Dim b As Byte = 0
            b = CByte((Me.ver.software >> 8) And &HFF)
            Return b
        End Get
    End Property
    Public ReadOnly Property VerSoftMajor() As Byte
        Get
            Dim b As Byte = 0
            b = CByte((Me.ver.software >> 16) And &HFF)
            Return b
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
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' TablePreferncesSet is typed Object, so these member assignments are late-bound. A passed
        ' object lacking Table_Version or TableSize makes them fail at run time.
        TablePreferncesSet.Table_Version = Me.Table_Version
        TablePreferncesSet.TableSize = m_intTotalTableDataSize
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Function ReadDataAndControlType(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As Short) As Boolean
        Dim data_read As Boolean = False
        Me.m_intControllerID = Primery
        Me.curr_secondery = Secondery
        ' An upper bound equal to the size gives seven slots (0..6), so a conversion starting at
        ' index 1 fits the six bytes.
        ReDim Me.conv_buf(0 To Me.m_intTotalTableDataSize)
        data_read = Me.ReadData(Me.conv_buf, Primery, Me.m_intTableCommandID, CUShort(Me.m_intTotalTableDataSize), CUShort(offset), Me.m_enumTableVersion)
        Return data_read
    End Function
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The constructor selects VersionOld, so Version20 is reached only after TableVersion is
        ' changed. The two helpers run the same conversion, and any other version leaves ver
        ' unchanged.
        If (Me.m_enumTableVersion = TableVersion.VersionOld) Then
            CopyDataVer0(data_direction)
        ElseIf (Me.m_enumTableVersion = TableVersion.Version20) Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer0(ByVal data_direction As DataDirection)
        With Me
            Dim conv_index As Integer = 1
            ' com precedes software, with one shared index that starts at 1.
            Utilities.ElementConverter(.conv_buf, .ver.com, data_direction, conv_index, Me.IsBigEndian)
            Utilities.ElementConverter(.conv_buf, .ver.software, data_direction, conv_index, Me.IsBigEndian)
        End With
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        With Me
            Dim conv_index As Integer = 1
            Utilities.ElementConverter(.conv_buf, .ver.com, data_direction, conv_index, Me.IsBigEndian)
            Utilities.ElementConverter(.conv_buf, .ver.software, data_direction, conv_index, Me.IsBigEndian)
        End With
    End Sub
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
            ' This uses the same table and column names as Version, so both classes write the same
            ' shape of row.
            m_objCollectDatabase.CreateTable("tbl_VERSION", New String(1) {"_com", "_software"})
            m_objCollectDatabase.InsertIntoDB("tbl_VERSION", New Object(1) {Me.ver.com, Me.ver.software})
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub
    Public Overrides Sub ReadFromDB()
        Try
            m_objCollectDatabase.OpenConnection("")
            m_objCollectDatabase.Read("SELECT * FROM tbl_VERSION")
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub
    Public Overrides Sub EditReadDB()
        Try
            ' com is narrowed to UShort. A stored value above 65535 makes the cast throw an
            ' overflow, and that exception is rethrown.
            Me.ver.com = CType(m_objCollectDatabase.DataTable.Rows(0)("_com"), UShort)
            Me.ver.software = CType(m_objCollectDatabase.DataTable.Rows(0)("_software"), UInteger)
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class

''' <summary>
''' Alarm_Info holds the alarm count in its high byte and per-alarm active flags in its low bits.
''' Each Alarm entry holds a code in its low byte and an attribute in its high byte.
''' </summary>
Public Structure NetAlarm_Struct

    Public Alarm_Info As Short
    Public LangCollection As MyCol
    ''' <summary>
    ''' Five entries (0..4). A structure's array starts as Nothing, so Initialize must run before
    ''' any indexed property is read.
    ''' </summary>
    <VBFixedArray(4)> Public Alarm() As Short
    Public Sub Initialize()
        ReDim Me.Alarm(0 To 4)
    End Sub
    Public ReadOnly Property AlarmCount() As Integer
        Get
            ' The arithmetic shift of the Short carries the sign bit along, and the &HFF mask
            ' strips it, so the count stays within 0..255.
            Return (CType(Me.Alarm_Info >> 8, Short) And &HFF)
        End Get
    End Property
    ''' <summary>
    ''' This is the default property and it is 0-based like the array, so s(0) is the code of the
    ''' first alarm.
    ''' </summary>
    Default Public ReadOnly Property AlarmCode(ByVal index As Integer) As Integer
        Get
            Return (CType(Me.Alarm(index), Integer) And &HFF)
        End Get
    End Property
    Public ReadOnly Property AlarmAttribute(ByVal index As Integer) As Integer
        Get
            ' The value is shifted as a Short and then masked to the attribute byte; &H0312 gives
            ' attribute 3 and code &H12.
            Return (CType(Me.Alarm(index) >> 8, Integer) And &HFF)
        End Get
    End Property
    Public ReadOnly Property AlarmStatus(ByVal index As Integer) As Alarm_Status
        Get
            Dim active As Short = 0
            ' index is 1-based, so alarm 1 reads bit 0. The And &HF keeps the shift count within
            ' 0..15.
            active = CType(Me.Alarm_Info >> ((index - 1) And &HF), Short) And &H1
            ' The count check comes first, so a slot beyond AlarmCount is EMPTY even when its flag
            ' bit is set. For example, Alarm_Info &H0305 has count 3 with bits 0 and 2 set, giving
            ' ACTIV, INACTIV and ACTIV, then EMPTY for index 4.
            If Me.AlarmCount < index Then
                Return Alarm_Status.EMPTY
            ElseIf active = 0 Then
                Return Alarm_Status.INACTIV
            Else
                Return Alarm_Status.ACTIV
            End If
        End Get
    End Property
    Public ReadOnly Property Global_Alarm_Status() As Alarm_Status
        Get
            If Me.AlarmCount = 0 Then
                Return Alarm_Status.EMPTY
            ElseIf (Me.Alarm_Info And &H1F) = 0 Then
                Return Alarm_Status.INACTIV
            Else
                Return Alarm_Status.ACTIV
            End If
        End Get
    End Property

    Public ReadOnly Property AlarmString(ByVal index As Integer) As String
        Get
            Dim ref As Integer = 0
            Dim temp_str, code_str As String
            temp_str = ""
            code_str = ""
            ' index is 1-based here but AlarmCode is 0-based, hence index - 1. Code 7 looks up the
            ' key Alarm_List_7.
            temp_str = LangCollection("Alarm_List_" & Me.AlarmCode(index - 1))
            ref = InStr(temp_str, "#")

            ' The first # is replaced by the attribute number, or simply removed when the
            ' attribute is 0, so "Sensor # low" with attribute 3 becomes "Sensor 3 low". Text
            ' without a # is returned as is.
            If ref > 0 Then
                code_str = Left(temp_str, ref - 1)
                If Me.AlarmAttribute(index - 1) <> 0 Then code_str += CStr(Me.AlarmAttribute(index - 1))
                code_str = code_str & Right(temp_str, Len(temp_str) - ref)
                Return code_str
            Else
                Return temp_str
            End If
        End Get
    End Property
End Structure
