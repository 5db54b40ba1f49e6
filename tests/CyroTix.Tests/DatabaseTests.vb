' Exercises the program's database helpers against fresh temp folders: CreateMissingDatabases lays
' down the standard databases, Command_on_database and Select_from_database run SQL on a file
' path, NamesTable keeps controller names, and cVelvonoDB builds and reads a history RDB. Each
' test makes its own GUID-named folder, so tests share no files. SQL text is run as written, so
' the caller doubles any apostrophe in a value, as the farm insert does.
Imports DalnoMex

''' <summary>The program's databases (FarmList.mdb, names.mdb, Tables.mdb, history .RDB) through its own database code.</summary>
Public Class DatabaseTests

    ''' <summary>
    ''' The path ends with a separator, so callers append a file name such as FarmList.mdb with a
    ''' plain &amp;.
    ''' </summary>
    Private Shared Function NewDBFolder() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "cyrotix_db_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Utilities.CreateMissingDatabases(dir)
        Return dir
    End Function

    <Fact>
    Public Sub FarmAddedIsListedForItsConnectionType()
        Dim db = NewDBFolder() & "FarmList.mdb"
        ' The statements frmConnectToFarm runs for a new farm and for its list.
        Utilities.Command_on_database("INSERT INTO FarmList (Farm_Name) VALUES ('" & "Jo's farm".Replace("'", "''") & "')", db)
        Utilities.Command_on_database("INSERT INTO FarmList (Farm_Name, iChip_SN) VALUES ('Chip farm', '1234')", db)
        ' Jo's farm has neither a chip serial nor a phone, so only it matches; the chip farm has
        ' iChip_SN set.
        Dim ipFarms = Utilities.Select_from_database("SELECT Farm_Name FROM FarmList WHERE iChip_SN is null and Farm_Phone is null", db)
        ' One apostrophe comes back, since the doubled quote was only SQL escaping.
        Assert.Equal({"Jo's farm"}, ipFarms.Rows.Cast(Of Data.DataRow).Select(Function(r) CStr(r(0))).ToArray())
        ' A null iChip_SN fails <>'' under SQL null rules, so Jo's farm is left out.
        Dim chipFarms = Utilities.Select_from_database("SELECT Farm_Name FROM FarmList WHERE iChip_SN<>''", db)
        Assert.Equal("Chip farm", chipFarms.Rows(0)(0))
        ' Master_Index was never supplied; the database numbers the rows 1 and 2 in insert order.
        Assert.Equal({1, 2}, Utilities.Select_from_database("SELECT Master_Index FROM FarmList", db).Rows.Cast(Of Data.DataRow).Select(Function(r) CInt(r(0))).ToArray())
    End Sub

    <Fact>
    Public Sub ControllerNameWrittenThroughNamesTableIsReadBack()
        Dim dir = NewDBFolder()
        Dim usb As New SolnoLio.NamesTable(dir, Layer.SECONDERY1, 5, Utilities.TransportDevices.Usb, 0)
        ' The name includes an apostrophe; reading it back through a new instance shows it was
        ' stored, not just kept in the object.
        usb.Name = "Coop's 5"
        Assert.Equal("Coop's 5", New SolnoLio.NamesTable(dir, Layer.SECONDERY1, 5, Utilities.TransportDevices.Usb, 0).Name)
        ' Names are kept per layer: controller 5 of the PRIMERY layer was never written and reads
        ' as an empty string, not Nothing.
        Assert.Equal("", New SolnoLio.NamesTable(dir, Layer.PRIMERY, 5, Utilities.TransportDevices.Usb, 0).Name)

        ' Over the network the names of a farm's controllers sit in its FarmList row, "n-name" joined by "@".
        Utilities.Command_on_database("INSERT INTO FarmList (Farm_Name, PRIMERY_controllers_names) VALUES ('F', '1-A@2-B@3-C')", dir & "FarmList.mdb")
        ' Over Net the name comes from the n-name list, so controller 2 finds 2-B.
        Dim net As New SolnoLio.NamesTable(dir, Layer.PRIMERY, 2, Utilities.TransportDevices.Net, 1)
        Assert.Equal("B", net.Name)
        ' Renaming rewrites only entry 2 of the joined list; 1-A and 3-C stay, as the next line
        ' reads back through fresh instances.
        net.Name = "Barn"
        Assert.Equal({"A", "Barn", "C"}, {1, 2, 3}.Select(Function(n) New SolnoLio.NamesTable(dir, Layer.PRIMERY, CByte(n), Utilities.TransportDevices.Net, 1).Name).ToArray())
        Assert.True(net.NameExist("Barn"))
    End Sub

    <Fact>
    Public Sub ControllerTypeListsOnlyItsOwnVersionTables()
        Dim db = NewDBFolder() & "Tables.mdb"
        ' Type 3 must not take the tables of type 23.
        Assert.Equal({"010000"}, Utilities.GetControllerSupportingTablesList(3, db).ToArray())
        ' Type 23 likewise gets only its own list.
        Assert.Equal({"010000"}, Utilities.GetControllerSupportingTablesList(23, db).ToArray())
        ' A missing database file gives Nothing rather than an empty list.
        Assert.Null(Utilities.GetControllerSupportingTablesList(3, db & ".missing"))
    End Sub

    <Fact>
    Public Sub HistoryDatabaseIsCreatedWrittenAndReadBack()
        Dim dir = Path.Combine(Path.GetTempPath(), "cyrotix_his_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim db As New cVelvonoDB(dir, "House1.RDB")
        db.CreateDBFile()
        Assert.True(db.DBExists(dir))
        ' The read-back list shows a PrimaryKey column ahead of the four listed and Temp. In
        ' stored as Temp In, so the inserts use the stored name.
        db.CreateTable("Temperature History", New List(Of String) From {"GrowthDay", "Date", "Temp. In", "Notes"}, New List(Of String) From {"Text", "Text", "Text", "Memo"}, True)
        Assert.True(db.FindTable("Temperature History"))
        db.InsertIntoDB("Temperature History", New List(Of String) From {"GrowthDay", "Date", "Temp In", "Notes"}, "3", "12/31/2020", "21.5", "it's warm")
        ' This row leaves out Notes.
        db.InsertIntoDB("Temperature History", New List(Of String) From {"GrowthDay", "Date", "Temp In"}, "4", "01/01/2021", "20")
        Dim dt As Data.DataTable = Nothing
        db.Read("SELECT * FROM [Temperature History] WHERE GrowthDay > 3", dt)
        Assert.Equal({"PrimaryKey", "GrowthDay", "Date", "Temp In", "Notes"}, dt.Columns.Cast(Of Data.DataColumn).Select(Function(c) c.ColumnName).ToArray())
        ' Non-string values are cast to Integer, so PrimaryKey 2 marks the second row; the
        ' left-out Notes must read back as an empty string, since CInt of DBNull would throw.
        Assert.Equal({2, 4, "01/01/2021", "20", ""}, dt.Rows(0).ItemArray.Select(Function(v) If(TypeOf v Is String, v, CObj(CInt(v)))).ToArray())
        ' The Memo column keeps the apostrophe, so the insert quotes its values.
        Assert.Equal("it's warm", db.GetTable("Temperature History").Rows(0)("Notes"))
        ' The growth-day index the history tables keep, written as AC2000Broiler/Ralsator/Belrirel write it.
        db.OpenConnection()
        db.CreateTable("tbl_Indexes", "_TableNumber", "_Index")
        db.InsertIntoDB("tbl_Indexes", "7", "0")
        db.UpdateDB("UPDATE tbl_Indexes SET tbl_Indexes.[_Index]='5'WHERE tbl_Indexes.[_TableNumber]='7'")
        ' Read with only a query fills db.DataTable, which the next line reads.
        db.Read("SELECT * FROM tbl_Indexes WHERE tbl_Indexes.[_TableNumber]='7'")
        Assert.Equal("5", db.DataTable.Rows(0)("_Index"))
        ' A table that already exists is left as it is.
        db.CreateTable("Temperature History", New List(Of String) From {"Other"})
        ' Five columns, PrimaryKey and the four first created, show that Other was not added.
        Assert.Equal(5, Utilities.GetTableColumnNumber("Temperature History", Path.Combine(dir, "House1.RDB")))
    End Sub

    <Fact>
    Public Sub DataRowsAreInsertedWithTheirValues()
        Dim dir = Path.Combine(Path.GetTempPath(), "cyrotix_his_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim db As New cVelvonoDB(dir, "House1.RDB")
        db.CreateDBFile()
        db.OpenConnection()
        db.CreateTable("tbl_Indexes", "_TableNumber", "_Index")
        Dim src As New Data.DataTable
        src.Columns.Add("_TableNumber")
        src.Columns.Add("_Index")
        src.Rows.Add("7", "it's 5")
        src.Rows.Add("8", "6")
        ' src.Select() with no filter gives every row, and each is inserted by position into
        ' _TableNumber and _Index, the apostrophe in it's 5 included.
        db.InsertIntoDB("tbl_Indexes", src.Select())
        ' A single row leaves out the column named, here its last one.
        src.TableName = "tbl_Indexes"
        src.Columns.Add("Shown")
        ' Rows.Add returns the new row; this overload takes no table argument and relies on the
        ' table name set just above.
        db.InsertIntoDB(src.Rows.Add("9", "7", "yes"), "Shown")
        db.Read("SELECT * FROM tbl_Indexes ORDER BY [_TableNumber]")
        ' Two cells per row show Shown was not stored; rows sort as text 7, 8, 9.
        Assert.Equal({"7", "it's 5", "8", "6", "9", "7"}, db.DataTable.Rows.Cast(Of Data.DataRow).SelectMany(Function(r) r.ItemArray.Cast(Of String)).ToArray())
    End Sub

    <Fact>
    Public Sub MissingFieldIsAppendedOnce()
        Dim db = NewDBFolder() & "FarmList.mdb"
        Utilities.Command_on_database("INSERT INTO FarmList (Farm_Name) VALUES ('A')", db)
        Assert.False(Utilities.ColumnInDBTableExist("FarmList", db, "Farm_Name", "Farm_IP"))
        ' A missing Text field is added and True returned; the repeat call below also returns True
        ' instead of failing on a duplicate.
        Assert.True(Utilities.CheckField("FarmList", db, "Farm_IP", True, "Text"))
        Assert.True(Utilities.CheckField("FarmList", db, "Farm_IP", True, "Text"))
        Assert.True(Utilities.ColumnInDBTableExist("FarmList", db, "Farm_Name", "Farm_IP"))
        ' The row that existed before the field was added reads an empty string there, not DBNull.
        Assert.Equal("", Utilities.Select_from_database("SELECT Farm_IP FROM FarmList", db).Rows(0)(0))
        ' A table that does not exist gives False.
        Assert.False(Utilities.CheckField("NoSuchTable", db, "X"))
    End Sub

End Class
