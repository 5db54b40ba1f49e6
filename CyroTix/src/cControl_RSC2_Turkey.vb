''' <summary>
''' Specializes the RSC2 controller for the turkey variant. It reads the main screen table, pushes
''' the general and per-scale values into the parameters manager keyed by controller number, and
''' then reloads the grid. The two curve bytes taken from the main screen are kept in fields. They
''' serve two purposes: naming the curve type through a language lookup, and deciding whether the
''' curve tables may be opened from the menu. In this class those fields are assigned only while
''' main screen data is displayed. Menu keys map to turkey or shared RSC2 table classes, and unknown
''' keys fall back to the base class. History requests always build the breeder history table.
''' </summary>
Public Class cControl_RSC2_Turkey : Inherits cControl_RSC2
    Sub New(_objCommincationMessageAssembly)
        MyBase.New(_objCommincationMessageAssembly)
    End Sub
    Public Overrides Function ReadAndDisplayMainScreenData() As DalnoMex.MainScreenTableReadProcessStates
        ' The read is kept in its own Try so its failures, whether a False result or an exception,
        ' return ReadMainScreenFailed. Errors while updating the display return
        ' ReadMainScreenDisplayFailed instead, so callers can tell the two stages apart.
        Try
            If ReadMainScreenTable() = False Then
                Return DalnoMex.MainScreenTableReadProcessStates.ReadMainScreenFailed
            End If
        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("cControl-RSC2", "ReadMainScreen", ControlNumber, , ex.ToString)
            Return DalnoMex.MainScreenTableReadProcessStates.ReadMainScreenFailed
        End Try

        Try
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.AlarmStatus, m_objMainScreen.AlarmStatus, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.GrowthDay, m_objMainScreen.Growth_Day, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.currentTime, m_objMainScreen.ttime, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale1ScaleType, m_objMainScreen.ScaleType_1(m_enumControllerType), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale1AverageWeight, m_objMainScreen.AvWeight_1, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale1ReferenceWeight, m_objMainScreen.ReferenceWeight_1, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale1uniformity, m_objMainScreen.Uniformity_1, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale1DailyGain, m_objMainScreen.Daily_Gain_1, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale1CV, m_objMainScreen.C_V_1, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale1SD, m_objMainScreen.S_D_1, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale1NumberOfWeights, m_objMainScreen.NoOfWeights_1, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale1LastWeights, m_objMainScreen.LastWeight_1, m_intControllerNumber)
            ' The curve byte must be stored before GetCurveType is called, because GetCurveType
            ' reads this field and not m_objMainScreen. In the other order, the label would
            ' describe the previous read's curve.
            m_byteRSC2CurveScale1 = m_objMainScreen.CurveBreScale1
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.CurveType, GetCurveType(), m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale2ScaleType, m_objMainScreen.ScaleType_2(m_enumControllerType), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale2AverageWeight, m_objMainScreen.AvWeight_2, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale2ReferenceWeight, m_objMainScreen.ReferenceWeight_2, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale2Uniformity, m_objMainScreen.Uniformity_2, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale2DailyGain, m_objMainScreen.Daily_Gain_2, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale2CV, m_objMainScreen.C_V_2, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale2SD, m_objMainScreen.S_D_2, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale2NumberOfWeights, m_objMainScreen.NoOfWeights_2, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.Scale2LastWeights, m_objMainScreen.LastWeight_2, m_intControllerNumber)

            ' Same ordering rule as scale 1: the field is set first, so GetCurveType("SCALE 2")
            ' sees the value just read.
            m_byteRSC2CurveScale2 = m_objMainScreen.CurveBreScale2
            m_objMainScreenParametersManager.UpdateItemValueByKey(DalnoMex.MainScreenParametersKeys.CurveTypeScale2, GetCurveType("SCALE 2"), m_intControllerNumber)

            ' The grid is reloaded only after every key has been updated, so it never shows a mix
            ' of old and new values. An exception in any update above skips it.
            LoadMainScreenParametersToGrid()
            Return DalnoMex.MainScreenTableReadProcessStates.ReadMainScreenSucceeded
        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("cControl-RSC2", "ReadMainScreen", ControlNumber, , ex.ToString)
            Return DalnoMex.MainScreenTableReadProcessStates.ReadMainScreenDisplayFailed
        End Try
    End Function
    ''' <summary>
    ''' Casts the stored byte to eTurkeyCurveTypes and uses the enum member name as the key into the
    ''' language control. Any argument other than "SCALE 2", including the default empty string,
    ''' selects scale 1. A byte with no matching enum member converts to its digits, for example
    ''' "7", and that text becomes the lookup key.
    ''' </summary>
    Protected Overrides Function GetCurveType(Optional ByVal forScale As String = "") As String
        Dim curveType As String = ""
        Dim CurveBreType As DalnoMex.eTurkeyCurveTypes = m_byteRSC2CurveScale1
        If forScale = "SCALE 2" Then
            CurveBreType = m_byteRSC2CurveScale2
        End If
        curveType = CStr(m_objLanguageControl(CurveBreType.ToString))
        Return curveType
    End Function
    ''' <summary>
    ''' Sets TableObj for the requested menu key. Keys not listed here are handled by the base
    ''' implementation.
    ''' </summary>
    Protected Overrides Sub ControlMenuTables(ByVal RequestedTableKey As String)
        Select Case RequestedTableKey
            Case "Flock"
                TableObj = New RSC2_Turkey_Tables.Control.Flock
            Case "System Parameter"
                TableObj = New RSC2_Tables.SystemParameterBre
            Case "Weighting Time"
                TableObj = New RSC2_Tables.WeightingTime
            Case "Active Range"
                TableObj = New RSC2_Tables.ActiveRangeBreeder
            Case "Range Mode"
                TableObj = New RSC2_Tables.RangeModeBreeder
            Case "Curve Scale 1"
                ' Curve tables open only when the stored byte is above 1. For example, 2 opens the
                ' table, while 0 or 1 leaves TableObj as Nothing, shows the auto-mode message and
                ' returns. Scale 1 uses Curve while scale 2 uses CurveBre.
                If m_byteRSC2CurveScale1 > 1 Then
                    TableObj = New RSC2_Tables.Curve
                Else
                    TableObj = Nothing
                    Call MessageBox.Show(m_objLanguageControl("RCS2_Massage_CurveinAutoMode"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Case "Curve Scale 2"
                If m_byteRSC2CurveScale2 > 1 Then
                    TableObj = New RSC2_Tables.CurveBre
                Else
                    TableObj = Nothing
                    Call MessageBox.Show(m_objLanguageControl("RCS2_Massage_CurveinAutoMode"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Case Else
                MyBase.ControlMenuTables(RequestedTableKey)
        End Select
    End Sub
    ''' <summary>
    ''' Always builds the breeder history table, whatever key is passed. The table is initialized
    ''' before use and published to modGlobals.TableObj. The controller's history index is set
    ''' before StartReadProcess so the read starts from that position. The table is then prepared
    ''' for display under the requested multi-language name.
    ''' </summary>
    Public Overrides Sub SetReferenceToHistoryCommand(ByRef _TableObj As SolnoLio.cTable, ByRef RequestedTableKey As String)
        _TableObj = New RSC2_Tables.HistoryRSC2Bre
        _TableObj.InitializeTable(m_objTablesConfigurator, Nothing)
        modGlobals.TableObj = _TableObj
        CType(_TableObj, SolnoLio.cHistoryTable).CurrentControllerTableIndex = m_intRequestedControlleHistoryTableCurrentIndex
        CType(_TableObj, SolnoLio.cHistoryTable).StartReadProcess()
        CType(_TableObj, SolnoLio.cHistoryTable).LogReadHistory = m_boolLogReadHistory
        InitializeRequestedTableObject(_TableObj, m_strRequestedTableMultiLanguageName)
        PrepareToShowTable()
    End Sub
    ''' <summary>
    ''' Returns the fixed name that identifies the turkey table set for this controller.
    ''' </summary>
    Public Overrides Function TablesAssemblyName() As String
        Return "RSC2 Turkey Tables"
    End Function
End Class
