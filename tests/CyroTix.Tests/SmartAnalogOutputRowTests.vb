Public Class SmartAnalogOutputRowTests

    Public Class Preferences
        Public Table_Version As Integer
        Public TableSize As Integer = 80
        Public LangCollection As New DalnoMex.LanguageCollection
    End Class

    <Fact>
    Public Sub SystemParametersShowTheAnalogOutput1RowOfModelsThatOfferNoChoiceForItAndSetKeepsIt()
        For Each objCase In {Tuple.Create(2, DalnoMex.SmartType.DC_Smart), Tuple.Create(3, DalnoMex.SmartType.DUAL_Drive), Tuple.Create(3, DalnoMex.SmartType.DUAL_Drive_NEW)}
            Dim objTable As New Smart.SystemParameters
            objTable.DeviceManager = New DeviceManager.clsDeviceManager(2, "OFF", "ON")
            objTable.DeviceManager.DevicesGroupIDsTranslator = Function(g As Byte) CType(g, Smart.DevicesGroups).ToString
            ' The model has no relays of its own; its tunnel fan choices are the 4 relay model's.
            objTable.NOFRelayForType = New SortedList(Of DalnoMex.SmartType, Short) From {{DalnoMex.SmartType.HOOD_FLOOR_HOOD_4, 4}, {DalnoMex.SmartType.HOOD_FLOOR_HOOD_8, 8}, {DalnoMex.SmartType.SMART_10__SMART_14, 10}, {objCase.Item2, 4}}
            objTable.SmartType = objCase.Item2
            objTable.SmartTypeOriginal = objCase.Item2
            objTable.InitializeTable(New Preferences With {.Table_Version = objCase.Item1})
            ' Read from the controller: analog output 1 drives the variable fan (byte 55, after the
            ' 10 relays, the curtains, the clock and two bytes).
            Dim bytMemory(79) As Byte
            bytMemory(55) = Smart.Analog_Outputs.VAR_FAN
            objTable.ConvertSettingHexStringToByteBuffer(BitConverter.ToString(bytMemory).Replace("-", ""))
            objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
            Assert.Equal(CByte(Smart.Analog_Outputs.VAR_FAN), objTable.mAnalogOutput1)
            Dim objGrid As New DalnoMex.datagridTable
            objGrid.Initialize(New System.Data.DataTable)
            objTable.SetRowsAndColsNum()
            objGrid.AddColumns(objTable.TableTotalColumns)
            objTable.ConvertDataFromStructureToDataTable(objGrid)
            ' The row follows the tunnel fan row and keeps its key; the next row follows it, and no
            ' blank row is left at the end.
            Assert.Equal(5, CInt(DalnoMex.Utilities.GetRowNumFromGridByName(objGrid, "System.AnalogOutput1")))
            Assert.Equal(6, CInt(DalnoMex.Utilities.GetRowNumFromGridByName(objGrid, "System.DigitalIn2")))
            Assert.Equal(objTable.TableTotalRows, objGrid.GetDataTable.Rows.Count)

            ' Set, from the display bound to the grid: the row, shown without a choice list, leaves
            ' the output as it was.
            Dim objView As New System.Windows.Forms.DataGridView
            objView.BindingContext = New System.Windows.Forms.BindingContext
            objView.DataSource = objGrid.GetDataTable
            Dim objDisplay As New DalnoMex.datagridDisplay
            objDisplay.Initialize(objView)
            objTable.PrepareGridForDisplay(objDisplay)
            objTable.UpdateStruct(objGrid, objDisplay)
            Assert.Equal(CByte(Smart.Analog_Outputs.VAR_FAN), objTable.mAnalogOutput1)
        Next
    End Sub

End Class
