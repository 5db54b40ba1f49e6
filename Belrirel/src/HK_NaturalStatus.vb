''' <summary>
''' The hotkey main page table
''' </summary>
Public Class HK_NaturalStatus
    Inherits SolnoLio.cTable

    ''' <summary>
    ''' Holds a reference to the Hot Key flag object
    ''' </summary>
    Private m_objHotKeyFlag As HotKeyFlag
    ''' <summary>
    ''' Holds a reference to the hotkey object
    ''' </summary>
    Private m_objHotKeys As HotKeys

    ''' <summary>
    ''' Default class constructor
    ''' </summary>
    Public Sub New()
        Me._ShowColumnsHeader = True
    End Sub

    ''' <summary>
    ''' Initializes the table. Finds relevent related objects 
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base call must come first; it fills _RelatedObjects, which the loop below scans.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i As Integer = 0 To Me._RelatedObjects.Count - 1
            ' Objects are matched by exact runtime type name. A derived or renamed type is not
            ' picked up, its field stays Nothing, and ReadData then fails on it.
            Select Case Me._RelatedObjects(i).GetType.Name
                Case "HotKeyFlag"
                    Me.m_objHotKeyFlag = CType(Me._RelatedObjects(i), HotKeyFlag)
                Case "HotKeys"
                    Me.m_objHotKeys = CType(Me._RelatedObjects(i), HotKeys)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Reads data from the IDP and stores in the structures
    ''' </summary>
    ''' <param name="Primery">Primery address of the IDP</param>
    ''' <param name="Secondery">Secondery address of the IDP</param>
    ''' <param name="offset">Offset result within the loop</param>
    ''' <returns>True/False</returns>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        Me.m_intControllerID = Primery
        Me.curr_secondery = Secondery
        ' The order matters: the flag is set, read, copied and transmitted before the hot keys are
        ' read. If the transmit fails, False is returned and the hot keys are not read.
        Me.m_objHotKeyFlag.flag = 1
        If Not Me.m_objHotKeyFlag.ReadData(Primery, Secondery, offset) Then Return False
        Me.m_objHotKeyFlag.CopyData(DataDirection.DATA_TO_CONTROLLER)
        ' The transmit always uses offset 0, whatever offset was passed in.
        If Not Me.m_objHotKeyFlag.TransmitData(Primery, Secondery, 0) Then Return False
        Return Me.m_objHotKeys.ReadData(Primery, Secondery, offset)
    End Function
    ''' <summary>
    ''' Copies the data from structure=>buffer OR buffer=>structure
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Only the hot keys are copied here; the flag object is copied inside ReadData.
        Me.m_objHotKeys.CopyData(data_direction)
    End Sub
    ''' <summary>
    ''' Configure the grid
    ''' </summary>
    ''' <returns>true/false</returns>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ColumnHeadersHeight = 27
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        ' Key suffix 6 is the header and suffixes 0 to 5 are the row labels, so adding a seventh
        ' row would reuse this key.
        dg_display.TheDataGrid.Columns(1).HeaderText = Me.Language("PPE_HK_Natural_Status6")
        Return True
    End Function
    ''' <summary>
    ''' Set the table size
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 6
    End Sub


  
    ''' <summary>
    ''' Writes the data from the structure to the grid
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To Me.m_intTableTotalRows - 1
            dg_table(i, 0) = Me.Language("PPE_HK_Natural_Status" & CStr(i))
        Next
        ' Rows do not follow Min_Vent order. Rows 0 and 1 show elements 2 and 3 with a percent
        ' sign, and rows 2 to 5 show elements 0, 1, 4 and 5 as they are.
        dg_table(0, 1) = CStr(Me.m_objHotKeys.hot_keys.Min_Vent(2)) & "%"
        dg_table(1, 1) = CStr(Me.m_objHotKeys.hot_keys.Min_Vent(3)) & "%"
        dg_table(2, 1) = Me.m_objHotKeys.hot_keys.Min_Vent(0)
        dg_table(3, 1) = Me.m_objHotKeys.hot_keys.Min_Vent(1)
        dg_table(4, 1) = Me.m_objHotKeys.hot_keys.Min_Vent(4)
        dg_table(5, 1) = Me.m_objHotKeys.hot_keys.Min_Vent(5)
    End Sub

    ''' <summary>
    ''' Updates the structure from a grid selected value
    ''' </summary>
    ''' <param name="AbortTransmit">True - Abort writing to IDP</param>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    ''' <summary>
    ''' Checks if the value meets the PID requirements (range for instance)
    ''' </summary>
    ''' <param name="row_num">Curr row</param>
    ''' <param name="col_num">Curr column</param>
    ''' <param name="dg_table">The datasource of the grid</param>
    ''' <remarks>In case of a violation of the requirements, 
    ''' the function should update with the closest valid value</remarks>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub
End Class
