' Maps one controller table of per-silo feed data into a five-column display grid. The constructor
' picks the table command by memory version. InitializeTable then sets the silo counts and sizes
' the record from the silo structure. CopyData moves the record between the conversion buffer and
' the structure in either direction. SetRowsAndColsNum, PrepareGridForDisplay and
' ConvertDataFromStructureToDataTable shape the grid and fill only the first NumSiloForDisplay
' rows.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HK_FeedBin
    Inherits cPlatinumProTable

    Public Sub New(ByVal memory_version As Memory_Version)
        ' Memory version 22 and later use a different command ID for the same table.
        If memory_version >= 22 Then
            m_intTableCommandID = &H128
        Else
            m_intTableCommandID = &HA1
        End If
        m_boolShowDownGrid = True
        _ShowColumnsHeader = True
    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' These five headers line up by index with the five columns set in SetRowsAndColsNum.
        m_ListStrFeedGridColumnsHeader.AddRange(New String() {Language("PP_SiloString"), Language("PP_Status"), Language("PP_Weight"), _
                                                              Language("HK_ScalesAndFeedA2D"), Language("HK_ScalesAndFeedZero")})
        ' From version 22 the record always holds 8 silos. Without AdvanceFeed only the first 4 of
        ' them are shown.
        If (m_intMemoryVersion >= 22) Then
            m_intNumberOfSilos = 8
            If m_objProgramSetup.AdvanceFeed Then
                NumSiloForDisplay = 8
            Else
                NumSiloForDisplay = 4
            End If
        Else
            NumSiloForDisplay = 4
        End If

        ' ReDim takes an upper bound, so passing 7 gives arrays of 8 elements. The record size
        ' then follows from the structure built here.
        m_structHK = New HK_SiloStruct(m_intNumberOfSilos - 1)
        struct_size = sizeof(m_structHK)
        m_intRecordSize = struct_size
    End Sub

    Private m_structHK As HK_SiloStruct

    Private m_ListStrFeedGridColumnsHeader As New List(Of String)
    Private NumSiloForDisplay As Byte

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim i As Integer
        Dim scale_var As Integer = 1

        ' Fields are transferred array by array, not silo by silo. The buffer order
        ' (CurrentWeight, SiloWeight, SiloStep, SiloA2D, SiloZero, SiloStatus) differs from the
        ' declaration order. Both directions must share this order.
        For i = 0 To m_intNumberOfSilos - 1
            ElementConverterA(conv_buf, m_structHK.CurrentWeight(i), data_direction, scale_var)
        Next

        For i = 0 To m_intNumberOfSilos - 1
            ElementConverterA(conv_buf, m_structHK.SiloWeight(i), data_direction, scale_var)
        Next

        For i = 0 To m_intNumberOfSilos - 1
            ElementConverterA(conv_buf, m_structHK.SiloStep(i), data_direction, scale_var)
        Next

        For i = 0 To m_intNumberOfSilos - 1
            ElementConverterA(conv_buf, m_structHK.SiloA2D(i), data_direction, scale_var)
        Next

        For i = 0 To m_intNumberOfSilos - 1
            ElementConverterA(conv_buf, m_structHK.SiloZero(i), data_direction, scale_var)
        Next

        For i = 0 To m_intNumberOfSilos - 1
            ElementConverterA(conv_buf, m_structHK.SiloStatus(i), data_direction, scale_var)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Integer

        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ColumnHeadersHeight = 27

        'init columns
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(i).HeaderText = m_ListStrFeedGridColumnsHeader(i)
        Next

        ' Returning True makes the grid show its lines.
        Return True     'display grid lines
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intTableTotalRows = NumSiloForDisplay  'Number of silos on HK grid in display
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer

        ' Only the displayed silos are filled. With 8 silos and AdvanceFeed off, silos 5 to 8 are
        ' skipped.
        For i = 0 To NumSiloForDisplay - 1
            dg_table(i, 0) = i + 1
            ' The status byte is cast to the enum, and its member name is used as the language
            ' key.
            dg_table(i, 1) = Language(CType(m_structHK.SiloStatus(i), Ralsator.modConsts.SiloStatusHk).ToString)
            ' "{0:0}" rounds to a whole number, so a converted weight of 1234.6 shows as "1235".
            dg_table(i, 2) = String.Format("{0:0}", WeightToViewNoFormat(m_structHK.SiloWeight(i)))
            dg_table(i, 3) = m_structHK.SiloA2D(i)
            dg_table(i, 4) = m_structHK.SiloZero(i)
        Next
    End Sub

    'structure definition for HK
    Private Structure HK_SiloStruct
        Dim SiloStatus() As Byte
        Dim SiloStep() As UInt16
        Dim SiloA2D() As UInt16
        Dim SiloZero() As UInt16
        Dim SiloWeight() As Single
        Dim CurrentWeight() As Int32

        Public Sub New(TotalFeeders As Integer)
            ReDim SiloStatus(TotalFeeders)
            ReDim SiloWeight(TotalFeeders)
            ReDim SiloA2D(TotalFeeders)
            ReDim SiloZero(TotalFeeders)
            ReDim CurrentWeight(TotalFeeders)
            ReDim SiloStep(TotalFeeders)
        End Sub
    End Structure
End Class
