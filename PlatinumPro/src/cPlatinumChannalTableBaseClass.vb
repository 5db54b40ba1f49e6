' Base for channel tables that turns on a lower grid backed by its own DataTable and routes grid
' clicks and value changes to one overridable handler. Derived classes supply the card kind, IO
' type, bank and per-card device data.
Imports DalnoMex

Public MustInherit Class cPlatinumChannalTableBaseClass
    Inherits cPlatinumProIOBaseTable

    Protected Property ForDisplay As Boolean = False

    Protected m_objHelper As clsDeviceTablesUIHelper
    Protected m_intCardNumber As Int16

#Region "To Be Inherited"
    Protected MustOverride Property CardKind As CARD_KIND
    Protected MustOverride Property IOType As DeviceIOType
    Protected MustOverride Property TypeOfIO As TypeOfIO
    Protected MustOverride Property ListDeviceDataForCard As List(Of Object)
#End Region
    Public Sub New()
        m_boolShowDownGrid = True
        m_objDtForDownGrid = New DataTable
    End Sub

    ''' <summary>
    ''' The lower grid is a single centered cell whose data is the DataTable created in the
    ''' constructor.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties As GridProperties
        Get
            Dim gp As New GridProperties

            gp.TotalColumns = 1
            gp.TotalRows = 1
            gp.ColumnsAlignment = New List(Of DataGridViewContentAlignment)

            gp.ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)


            gp.Data = m_objDtForDownGrid
            Return gp
        End Get
    End Property

    ''' <summary>
    ''' CellClick and CellValueChanged both call UpdateRelayStatus, which is not handled at the
    ''' upper level, and both request a table update.
    ''' </summary>
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of DalnoMex.TableGridEventsHandlerDefinition))
        Dim gridEventObject As New TableGridEventsHandlerDefinition
        gridEventObject.GridEvent = DataGridViewEvents.CellClick

        gridEventObject.EventHandler = AddressOf UpdateRelayStatus
        gridEventObject.PerformActionInUpperLevel = False
        gridEventObject.ActionToPerform = ActionToPerformInUpperLevel.UpdateTable
        TableGridEventListObject.Add(gridEventObject)

        gridEventObject = New TableGridEventsHandlerDefinition
        gridEventObject.GridEvent = DataGridViewEvents.CellValueChanged

        gridEventObject.EventHandler = AddressOf UpdateRelayStatus
        gridEventObject.PerformActionInUpperLevel = False
        gridEventObject.ActionToPerform = ActionToPerformInUpperLevel.UpdateTable
        TableGridEventListObject.Add(gridEventObject)
    End Sub

    ''' <summary>
    ''' Does nothing here; derived classes override it to react to clicks and edits in the grid.
    ''' </summary>
    Protected Overridable Sub UpdateRelayStatus(GridData As DalnoMex.GridProperties)

    End Sub


    Private Sub BuildDownGridString()

    End Sub

End Class
