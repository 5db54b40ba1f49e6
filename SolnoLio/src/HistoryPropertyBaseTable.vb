' Stores a master signature and a table signature, both DOS-format date/time values held as
' UInt32, plus a controller table index, and turns the signatures into display text. CopyData
' moves the three numbers through conv_buf in a fixed order. ConvertDataFromStructureToDataTable
' then converts each nonzero signature with FromDosTimeFormatToTime and TrimDateTime, or writes
' "EMPTY" when it is zero. MasterSignature and TableSignature return either that text or the raw
' number, and LogReadHistory decides whether both steps write to the log.
Imports Velvono
Imports DalnoMex.Utilities
Imports DalnoMex

Public Class HistoryPropertyBaseTable
    Inherits cTable


    Protected m_strMasterSignature As String
    Protected m_strTableSignature As String


    Protected m_intMasterSignature As UInt32
    Protected m_intTableSignature As UInt32

    Protected m_intCurrentControllerTableIndex As UInt32

    ''' <summary>
    ''' These (find, replace) pairs are applied in row order: colons and backslashes are removed and
    ''' spaces become underscores. TrimDateTime loops over a fixed range of 0 to 2, so a new row
    ''' also needs that bound changed.
    ''' </summary>
    Protected m_strArrayDateTimeCharReplacment(,) As String = {{":", ""}, {"\", ""}, {" ", "_"}}

    Protected m_boolLogReadHistory As Boolean = False

    ''' <summary>
    ''' True returns the text set by ConvertDataFromStructureToDataTable, which is Nothing until
    ''' that method has run; False returns the raw number in decimal.
    ''' </summary>
    Public ReadOnly Property MasterSignature(Optional ByVal FormatedSignature As Boolean = True) As String
        Get
            If FormatedSignature Then
                Return m_strMasterSignature
            Else
                Return m_intMasterSignature.ToString
            End If
        End Get
    End Property

    Public ReadOnly Property TableSignature(Optional ByVal FormatedSignature As Boolean = True) As String
        Get
            If FormatedSignature Then
                Return m_strTableSignature
            Else
                Return m_intTableSignature.ToString
            End If
        End Get
    End Property

    Public Overridable ReadOnly Property CurrentControllerTableIndex() As Long
        Get
            Return m_intCurrentControllerTableIndex
        End Get
    End Property

    Public Property LogReadHistory() As Boolean
        Get
            Return m_boolLogReadHistory
        End Get
        Set(ByVal Value As Boolean)
            m_boolLogReadHistory = Value
        End Set
    End Property

    ''' <summary>
    ''' Each field is boxed into temp, passed with a count of 1, and cast back, so whatever
    ''' ElementConverter leaves in temp becomes the field's value. The order master, table, index
    ''' must match the layout in conv_buf.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim var_size As Integer = 1

        Dim temp As Object

        temp = m_intMasterSignature
        ElementConverter(conv_buf, temp, data_direction, var_size, IsBigEndian)
        m_intMasterSignature = CType(temp, UInt32)

        temp = m_intTableSignature
        ElementConverter(conv_buf, temp, data_direction, var_size, IsBigEndian)
        m_intTableSignature = CType(temp, UInt32)


        temp = m_intCurrentControllerTableIndex
        ElementConverter(conv_buf, temp, data_direction, var_size, IsBigEndian)
        m_intCurrentControllerTableIndex = CType(temp, UInt32)
        WriteLoggerFile("HistoryPropertyBaseTable", "CopyData", CByte(m_intControllerID), , "Current Controller Table Index: " & m_intCurrentControllerTableIndex, , m_boolLogReadHistory)

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim strZeroDate As String = "EMPTY"

        ' A zero signature is shown as EMPTY instead of being converted.
        If m_intMasterSignature = 0 Then
            m_strMasterSignature = strZeroDate
        Else
            ' strZeroDate is reused to hold the converted text: the log gets it untrimmed, and the
            ' property gets it trimmed.
            strZeroDate = CStr(FromDosTimeFormatToTime(m_intMasterSignature))
            WriteLoggerFile("HistoryPropertyBaseTable", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), , _
                            "M A S T E R      S I G N A T U R E: " & strZeroDate, , m_boolLogReadHistory)
            m_strMasterSignature = TrimDateTime(strZeroDate)
        End If

        If m_intTableSignature = 0 Then
            m_strTableSignature = "EMPTY"
        Else
            strZeroDate = CStr(FromDosTimeFormatToTime(m_intTableSignature))
            WriteLoggerFile("HistoryPropertyBaseTable", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), , _
                            "T A B L E        S I G N A T U R E: " & strZeroDate, , m_boolLogReadHistory)
            m_strTableSignature = TrimDateTime(strZeroDate)
        End If
    End Sub

    ''' <summary>
    ''' For example, "12:30 PM" becomes "1230_PM", while forward slashes are kept.
    ''' </summary>
    Private Function TrimDateTime(ByVal strDateTime As String) As String

        For k As Integer = 0 To 2
            strDateTime = strDateTime.Replace(m_strArrayDateTimeCharReplacment(k, 0), m_strArrayDateTimeCharReplacment(k, 1))
        Next

        Return strDateTime
    End Function

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
End Class
