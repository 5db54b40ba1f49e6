' Reads the controller's version record (table command 1) into conv_buf and decodes it into one of
' two layouts chosen by Table_Version. Version 1 packs the communication version into 16 bits,
' while later versions use 32 bits with an added revision byte. The read-only properties extract
' the major, minor and revision bytes with shifts and masks, and DisplayCommVersion and
' DisplaySoftVersion format them as text. ReadDataAndControlType has to run, followed by CopyData,
' before the properties reflect the device.
Imports DalnoMex
Imports SolnoLio
Public Class TestVersion
    Inherits cTable

#Region "Declarations"
    Private Structure TestVersion_Struct
        Dim com As UInteger
        Dim software As UInteger
    End Structure
    ''' <summary>
    ''' Version-1 layout: a 16-bit com value, a spare byte, then the 32-bit software value.
    ''' </summary>
    Private Structure TestVersion1_Struct
        Dim com As UShort
        Dim dummy As Byte
        Dim software As UInteger
    End Structure
    Private ver As TestVersion_Struct
    Private ver1 As TestVersion1_Struct
#End Region
#Region "Constructors"
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 1
        m_strTableName = "PB_Display_Test"
    End Sub
#End Region
#Region "Properties"
    Public ReadOnly Property VerCommMinor As Byte
        Get
            If Table_Version = 1 Then
                ' Version 1 keeps the minor number in the low byte of com; later versions keep it
                ' in bits 8 to 15.
                Return (ver1.com And &HFF)
            Else
                Return (ver.com >> 8) And &HFF
            End If
        End Get
    End Property
    Public ReadOnly Property VerCommMajor As Byte
        Get
            If Me.Table_Version = 1 Then
                ' Masking with &H7F drops the top bit of the high byte, so com &H8305 gives major
                ' 3 and minor 5.
                Return (ver1.com >> 8) And &H7F
            Else
                ' For example, com &H00030512 gives major 3, minor 5 and revision &H12, which is
                ' 18.
                Return (ver.com >> 16) And &HFF
            End If
        End Get
    End Property
    Public ReadOnly Property VerCommRevision As Byte
        Get
            If Me.Table_Version = 1 Then
                ' Version 1 has no communication revision, so 0 is returned.
                Return 0
            Else
                Return ver.com And &HFF
            End If
        End Get
    End Property
    Public ReadOnly Property VerSoftRevision As Byte
        Get
            If Me.Table_Version = 1 Then
                Return (ver1.software) And &HFF
            Else
                Return (ver.software) And &HFF
            End If
        End Get
    End Property
    Public ReadOnly Property VerSoftMinor As Byte
        Get
            If Table_Version = 1 Then
                Return (ver1.software >> 8) And &HFF
            Else
                Return (ver.software >> 8) And &HFF
            End If
        End Get
    End Property
    Public ReadOnly Property VerSoftMajor As Byte
        Get
            If Me.Table_Version = 1 Then
                ' Software is split the same way in both layouts: &H020A03 gives major 2, minor 10
                ' and revision 3.
                Return (ver1.software >> 16) And &HFF
            Else
                Return (ver.software >> 16) And &HFF
            End If
        End Get
    End Property

#End Region
#Region "Methods"

    Public Overloads Function ReadDataAndControlType(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As Short) As Boolean
        Dim success As Boolean = False
        m_intControllerID = Primery
        curr_secondery = Secondery
        ' ReDim with the data size as the upper bound gives indices 0 to size, so 1-based offsets
        ' up to the full size fit.
        ReDim conv_buf(m_intTotalTableDataSize)
        ' This only fills conv_buf; ver and ver1 change only when CopyData runs afterwards.
        success = ReadData(conv_buf, Primery, m_intTableCommandID, m_intTotalTableDataSize, offset, Table_Version)
        Return success
    End Function
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        Else
            CopyDataVer2(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        ' Fields are converted in declaration order through one shared index starting at byte 1,
        ' with the byte order given by IsBigEndian.
        Dim dataindex As Integer = 1
        Utilities.ElementConverter(conv_buf, ver.com, data_direction, dataindex, IsBigEndian)
        Utilities.ElementConverter(conv_buf, ver.software, data_direction, dataindex, IsBigEndian)
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim dataindex As Integer = 1
        Utilities.ElementConverter(conv_buf, ver1.com, data_direction, dataindex, IsBigEndian)
        Utilities.ElementConverter(conv_buf, ver1.dummy, data_direction, dataindex, IsBigEndian)
        Utilities.ElementConverter(conv_buf, ver1.software, data_direction, dataindex, IsBigEndian)
    End Sub
    ''' <summary>
    ''' The grid overrides from here on are empty and produce no grid content; PrepareGridForDisplay
    ''' returns the default False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
    End Function
    Public Overrides Sub SetRowsAndColsNum()
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
#End Region
    Public Function DisplayCommVersion() As String
        Dim Display As String = ""
        If Table_Version = 1 Then
            Display = VerCommMajor & "." & String.Format("{0:00}", VerCommMinor)
        Else
            ' Later versions add the revision and a language caption, giving "3.05  r18  "
            ' followed by the PP_New_Version7 text, whereas version 1 gives just "3.05".
            Display = VerCommMajor & "." & String.Format("{0:00}", VerCommMinor) & "  r" & String.Format("{0:00}", VerCommRevision) & "  " & Language("PP_New_Version7")
        End If
        Return Display
    End Function
    Public Function DisplaySoftVersion() As String
        Dim Display As String = ""
        ' Minor and revision are padded to two digits, so major 2, minor 10 and revision 3 give
        ' "2.10  r03".
        Display = VerSoftMajor & "." & String.Format("{0:00}", VerSoftMinor) + "  r" + String.Format("{0:00}", VerSoftRevision)
        Return Display
    End Function

End Class
