' Combines a growth-day table and a time table, both handed in as related objects, into one
' two-row grid of time and growth day. InitializeTable must run first to find those objects.
' Display reads their values, UpdateStruct writes edits back into them, and TransmitData copies
' and sends each in turn, growth day first and then time. ReadData does nothing here and reports
' success.
Option Explicit On
Imports DalnoMex
Imports SolnoLio
Imports DalnoMex.Utilities
Imports System.Runtime.InteropServices

Public Class ManagementTimeAndGrowthDay
    Inherits cEmptyTable

#Region "Constants & Variables"

    Private m_objGrowthDayTable As ACGrowthDay
    Private m_objTimeTable As ACTimeTable
    Private m_strTime As String

#End Region

#Region "Accessors"

    Public ReadOnly Property Time() As String
        Get
            Return m_objTimeTable.FotmatedTime
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        MyBase.enable_send_to = True
    End Sub

#End Region

#Region "Overrides"

    Public Overloads Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim MyObject As Object
        ' Related objects are matched by exact type name. If there are duplicates, the last of
        ' each kind wins, and a missing kind leaves its field Nothing.
        For intIndex As Integer = 0 To Me._RelatedObjects.Count - 1
            MyObject = Me._RelatedObjects(intIndex)
            Select Case MyObject.GetType.Name
                Case "ACGrowthDay"
                    m_objGrowthDayTable = MyObject
                Case "ACTimeTable"
                    m_objTimeTable = MyObject
            End Select
        Next
        ' Takes the language collection from the time table, which throws if no ACTimeTable was
        ' among the related objects.
        Language = m_objTimeTable.LangCollection
    End Sub

    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        Return True
    End Function

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean

        Dim strErrMsg As String
        strErrMsg = ""
        Dim bolSucceeded As Boolean
        ' Each table's struct is copied to its buffer just before that table is sent.
        m_objGrowthDayTable.CopyData(DalnoMex.DataDirection.StructToBuffer)
        bolSucceeded = m_objGrowthDayTable.TransmitData(Primery, offset)
        If Not bolSucceeded Then
            strErrMsg = "Failed to transmit Growth day"
        End If

        ' The time table is still sent when the growth day failed, and it always uses offset 0
        ' rather than the caller's offset.
        m_objTimeTable.CopyData(DalnoMex.DataDirection.StructToBuffer)
        If Not m_objTimeTable.TransmitData(Primery, 0) Then
            strErrMsg += " Failed to transmit time table"
            bolSucceeded = False
        End If

        If Not bolSucceeded Then
            ' Both failure messages are joined, so a single log entry records which parts failed.
            WriteErrorToFile("ManagementTimeAndGrowth", "TransmitData", DalnoMex.DataDirection.SendToErrLog, 0, strErrMsg, 0, False)
        End If
        Return bolSucceeded
    End Function

    ''' <summary>
    ''' prepare the dataGrid display 
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        'set column 0 to left alignment
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft

        'set column 0 to be read only
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("Ac2_Config_Col1").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("Ac2_Config_Col2").ToString

        dg_display.CellFormat(0, 1) = "{0:0}" ' GeneralNumericDisplayFormat
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub

    ''' <summary>
    ''' update data grid 
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("Ac2_Timer_Row0")
        dg_table(0, 1) = m_objTimeTable.FotmatedTime
        dg_table(1, 0) = Language("Ac2_GrowthDay_Row0")
        dg_table(1, 1) = m_objGrowthDayTable.GrowthDay
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' The time text is converted to a number here, and the Time setter then narrows it to the
        ' Single or Short that the time table's version uses. FotmatedTime keeps its old text
        ' until that table's CopyData runs.
        m_objTimeTable.Time = FromTimeToNum(dg_table(0, 1))
        m_objGrowthDayTable.GrowthDay = CUShort(dg_table(1, 1))

    End Sub

    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        VariablesList.Add(m_objGrowthDayTable.GrowthDay)
    End Sub
#End Region

End Class
