''' <summary>
''' Reads and formats the controller's communication and software version numbers. TestVersion
''' unpacks two packed fields under command 1 and splits them into major, minor and revision parts
''' with shifts and masks. VersionsDisplay shows the software version in a one-row grid without
''' reading anything itself. It takes its data from a TestVersion found among its related objects at
''' initialization, so that object must be passed in and read before the grid is filled.
''' </summary>
Public Class TestVersion
    Inherits SolnoLio.cRFS6Table

    Private ver1 As TestVersion1_Struct

    Public Sub New()
        m_intTableCommandID = 1
    End Sub

    Public ReadOnly Property VerCommMinor As Byte
        Get
            ' com packs minor in bits 0 to 7 and major in bits 8 to 14, and the &H7F mask drops
            ' bit 15. For example, &H0105 gives major 1 and minor 5, shown as "1.05".
            Return ver1.com And &HFF
        End Get

    End Property
    Public ReadOnly Property VerCommMajor As Byte
        Get
            Return (ver1.com >> 8) And &H7F
        End Get
    End Property
    Public ReadOnly Property VerCommRevision As Byte
        Get
            Return 0
        End Get
    End Property
    Public ReadOnly Property VerSoftRevision As Byte
        Get
            ' software packs revision, minor and major in its low three bytes. For example,
            ' &H010203 gives major 1, minor 2 and revision 3, which DisplaySoftVersion formats as
            ' "1.02  r03".
            Return ver1.software And &HFF
        End Get

    End Property
    Public ReadOnly Property VerSoftMinor As Byte
        Get
            Return (ver1.software >> 8) And &HFF
        End Get
    End Property
    Public ReadOnly Property VerSoftMajor As Byte
        Get
            Return (ver1.software >> 16) And &HFF
        End Get

    End Property

    ''' <summary>
    '''  Reads  Table Only! For Hyper Tables Only
    ''' </summary>
    ''' <returns>
    ''' bool.
    ''' </returns>
    Public Function ReadDataAndControlType(ByVal Primery As Byte, ByVal offset As Short) As Boolean
        m_intControllerID = Primery
        ' ReDim takes the upper bound, so the buffer holds m_intTotalTableDataSize + 1 bytes,
        ' which leaves room for CopyData's cursor starting at 1.
        ReDim conv_buf(m_intTotalTableDataSize)
        Return (Me.ReadData(conv_buf, Primery, CByte(Me.m_intTableCommandID), CType(Me.m_intTotalTableDataSize, UShort), CUShort(offset), CType(Table_Version, DalnoMex.TableVersion)))

    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Dim i As Integer = 1
        DalnoMex.Utilities.ElementConverter(conv_buf, ver1.com, data_direction, i, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, ver1.software, data_direction, i, IsBigEndian)

    End Sub

    Public Function DisplayCommVersion() As String
        Return VerCommMajor & "." & String.Format("{0:00}", VerCommMinor)

    End Function

    Public Function DisplaySoftVersion() As String
        Return VerSoftMajor & "." & String.Format("{0:00}", VerSoftMinor) & "  r" & String.Format("{0:00}", VerSoftRevision)

    End Function


End Class

Public Class VersionsDisplay
    Inherits SolnoLio.cRFS6Table
    Private m_objTestVersion As TestVersion

    Public Sub New()
        m_intTableCommandID = 1
        Me._ShowColumnsHeader = False


        Me.m_boolRefreshTable = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        ' The match is on the runtime type name, so if several TestVersion objects are present,
        ' the last one wins. If none is present, m_objTestVersion stays Nothing, and
        ' PrepareGridForDisplay and ConvertDataFromStructureToDataTable fail when they dereference
        ' it.
        For i = 0 To Me._RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType().Name
                Case "TestVersion"
                    Me.m_objTestVersion = CType(_RelatedObjects(i), TestVersion)
            End Select
        Next
    End Sub

    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        ' Nothing is read here; the values come from the related TestVersion, which has to be read
        ' on its own.
        Return (True)

    End Function


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' Cell (0,0) holds the label, and ConvertDataFromStructureToDataTable puts the software
        ' version text in cell (0,1).
        dg_display.Item(0, 0) = m_objTestVersion.LangCollection("RFS6_Version0")
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 1
        m_intTableTotalColumns = 2 ' not convert from Hex - so its strings 

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        dg_table.AddData(m_objTestVersion.DisplaySoftVersion, 0, 1)

    End Sub
End Class
