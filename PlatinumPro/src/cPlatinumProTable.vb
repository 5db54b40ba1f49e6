Imports ControllerConfiguration

''' <summary>
''' Base of the Platinum Pro screen tables. The preferences object of the controller copies its
''' fields into the properties of the same name (cTable.SetPreferencesValues).
''' </summary>
Public Class cPlatinumProTable
    Inherits cPlatinumTable

#Region "Class Members"
    Protected m_objDevicesGroupsManager As DevicesGroupsManager.cDevicesGroupsManager
    Protected m_objConfigurator As clsControllerConfiguratorManager
    Protected m_objProgramSetup As cProgramConfigData
    Protected m_objIOMap As IOMap
    Protected m_objHardwareSetup As CardsConfigData
    Protected m_enumPlatinumType As ControllerType
    Protected m_intMemoryVersion As Short
    ''' <summary>
    ''' Set by tables whose size depends on the controller (number of scales, weights, alarms):
    ''' InitializeTable then asks the controller for the command's size.
    ''' </summary>
    Protected m_boolReadTableSizeFromController As Boolean
    Protected m_boolAdvanecFeed As Boolean
    Protected m_boolFeedArea As Boolean
    Protected m_boolEnableChill As Boolean
    Protected m_boolIsFeedScale As Boolean
    Protected m_sngWodReduce As Single
    ' The installation settings ProgramConfig decodes for the other tables.
    Protected m_enumZoneInletOpMode As ZoneInletOperationMode
    Protected m_enumByWeightCurvePoint As CurvePoint
    Protected m_enumWinSpeedUnit As SpeedUnits
    Protected m_enumHeatMode As VarHeatMode
    Protected m_enumHeatCycle As YES_NO
    Protected m_intFirstTunnelLevel As Byte
    Protected m_initBirds As Single
    Protected m_intSwitchChangeFlag As Byte
    Protected m_intTempReminderFlag As Byte
    Protected m_enumCurveSelectorBre As CurveSelectorBre
    Protected m_enumScaleModeBro As ScaleModeBro
    Protected m_enumFeedByQuantity As Byte
#End Region

#Region "Class Properties"
    ''' <summary>
    ''' Setting this also takes the program, IO-map and hardware configurations from the manager.
    ''' </summary>
    Public Property Configurator() As clsControllerConfiguratorManager
        Get
            Return m_objConfigurator
        End Get
        Set(value As clsControllerConfiguratorManager)
            m_objConfigurator = value
            If value Is Nothing Then Exit Property
            Try
                m_objProgramSetup = m_objConfigurator.GetConfiguration(ConfigurationType.ProgramConfiguration)
                m_objIOMap = m_objConfigurator.GetConfiguration(ConfigurationType.IOMapping)
                m_objHardwareSetup = m_objConfigurator.GetConfiguration(ConfigurationType.HardwareConfiguration)
            Catch ex As Exception
                Utilities.WriteErrorToFile(Me.GetType.Name, "Configurator", m_intControllerID, m_intTableCommandID, ex.ToString)
            End Try
        End Set
    End Property

    Public Property DevicesGroupsManager() As DevicesGroupsManager.cDevicesGroupsManager
        Get
            Return m_objDevicesGroupsManager
        End Get
        Set(value As DevicesGroupsManager.cDevicesGroupsManager)
            m_objDevicesGroupsManager = value
        End Set
    End Property

    Public Property PlatinumType() As ControllerType
        Get
            Return m_enumPlatinumType
        End Get
        Set(value As ControllerType)
            m_enumPlatinumType = value
        End Set
    End Property

    Public Property MemoryVersion() As Short
        Get
            Return m_intMemoryVersion
        End Get
        Set(value As Short)
            m_intMemoryVersion = value
        End Set
    End Property

    Public Property AdvanceFeed() As Boolean
        Get
            Return m_boolAdvanecFeed
        End Get
        Set(value As Boolean)
            m_boolAdvanecFeed = value
        End Set
    End Property

    Public Property FeedArea() As Boolean
        Get
            Return m_boolFeedArea
        End Get
        Set(value As Boolean)
            m_boolFeedArea = value
        End Set
    End Property

    Public Property EnableChill() As Boolean
        Get
            Return m_boolEnableChill
        End Get
        Set(value As Boolean)
            m_boolEnableChill = value
        End Set
    End Property

    Public Property FeedScaleFlag() As Boolean
        Get
            Return m_boolIsFeedScale
        End Get
        Set(value As Boolean)
            m_boolIsFeedScale = value
        End Set
    End Property

    Public Property ZoneInletOpMode() As ZoneInletOperationMode
        Get
            Return m_enumZoneInletOpMode
        End Get
        Set(value As ZoneInletOperationMode)
            m_enumZoneInletOpMode = value
        End Set
    End Property

    Public Property ByWeightCurvePoint() As CurvePoint
        Get
            Return m_enumByWeightCurvePoint
        End Get
        Set(value As CurvePoint)
            m_enumByWeightCurvePoint = value
        End Set
    End Property

    Public Property HeatMode() As VarHeatMode
        Get
            Return m_enumHeatMode
        End Get
        Set(value As VarHeatMode)
            m_enumHeatMode = value
        End Set
    End Property

    Public Property WodReduce() As Single
        Get
            Return m_sngWodReduce
        End Get
        Set(value As Single)
            m_sngWodReduce = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Position in conv_buf of the converters that take no index of their own.
    ''' </summary>
    Protected m_intBufferIndex As Integer
    ''' <summary>
    ''' Direction of the CopyData call under way.
    ''' </summary>
    Protected m_enumDataDirection As DataDirection

    ''' <summary>
    ''' Fills the table from conv_buf (DATA_TO_PC), or conv_buf from the table; the record starts
    ''' after the header byte.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        m_intBufferIndex = 1
        m_enumDataDirection = data_direction
        If data_direction = DataDirection.DATA_TO_PC Then
            CopyDataForReceive()
        Else
            CopyDataForTransmit()
        End If
    End Sub

    Protected Overridable Sub CopyDataForReceive()
    End Sub

    Protected Overridable Sub CopyDataForTransmit()
    End Sub

    ''' <summary>
    ''' Converts one field at the table's own buffer position; with no direction it writes the
    ''' field into the buffer.
    ''' </summary>
    Protected Overloads Sub ElementConverterA(ByRef Buff() As Byte, ByRef Data As Object, Optional ByVal Direction As DataDirection = DataDirection.DATA_TO_CONTROLLER)
        Utilities.ElementConverterA(Buff, Data, Direction, m_intBufferIndex)
    End Sub

    Protected Overloads Sub ElementConverterA(ByRef Buff() As Byte, ByRef Data As Object, ByVal Direction As DataDirection, ByRef Index As Integer)
        Utilities.ElementConverterA(Buff, Data, Direction, Index)
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Through TableSize, so a table that counts its records from the size sees the new size.
        If m_boolReadTableSizeFromController AndAlso GetCommandSize() Then
            Me.TableSize = m_intTotalTableDataSize
        End If
    End Sub

End Class
