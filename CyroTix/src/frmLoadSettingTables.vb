''' <summary>
''' Builds a checkbox at run time for each settings table reported by the current node, laid out top
''' to bottom in columns inside GroupBox1. Each box starts from a stored Boolean array, looked up by
''' connection type, farm name and controller info, that is read by array position. Clicks on a box
''' are passed to the node's Mark_Tables with all the boxes. The OK button writes every box state
''' back to the same positions, while Close leaves the stored array unchanged.
''' </summary>
Public Class frmLoadSettingTables

    Private chk_table() As CheckBox
    ''' <summary>
    ''' Boxes per column: with 45 tables, indexes 0–19 fill the first column, 20–39 the second and
    ''' 40–44 the third.
    ''' </summary>
    Private NUM_IN_COLUMN As Short = 20

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub Initialize()

        Dim tables() As SolnoLio.cTable = Nothing
        mySite.current_node.Value.DownloadControllerSettings_CreateTablesList(tables)
        ' Box 0 is built outside the loop without any check, so the table list must hold at least
        ' one entry.
        ReDim chk_table(tables.Length - 1)
        chk_table(0) = New CheckBox
        chk_table(0).Left = 15
        chk_table(0).Top = 15
        Set_CheckBox_Properties(0, tables(0).TableName)
        GroupBox1.Controls.Add(chk_table(0))

        For i As Integer = 1 To chk_table.Length - 1
            chk_table(i) = New CheckBox
            ' A new column starts level with box 0, 20 px to the right of the box in the same row.
            ' For example, box 20 gets Left = 15 + 150 + 20 = 185.
            If i Mod NUM_IN_COLUMN = 0 Then
                chk_table(i).Top = chk_table(0).Top
                chk_table(i).Left = chk_table(i - NUM_IN_COLUMN).Left + chk_table(i - NUM_IN_COLUMN).Width + 20
            Else
                ' Inside a column, each box sits 1 px below the one before it, so Top grows by 18
                ' + 1 = 19 per row.
                chk_table(i).Left = chk_table(i - 1).Left
                chk_table(i).Top = chk_table(i - 1).Top + chk_table(i - 1).Height + 1
            End If

            Set_CheckBox_Properties(i, tables(i).TableName)
            ' Only boxes from index 1 onward get this font, so box 0 keeps the default font.
            chk_table(i).Font = New System.Drawing.Font("Arial Unicode MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
            GroupBox1.Controls.Add(chk_table(i))

        Next
        ' This runs after every box exists, because the whole array is passed at once.
        mySite.current_node.Value.Arrange_Tables_To_Load_Form(chk_table)

        btnClose.Text = Language("COMMON_Close")
        BtnSave.Text = Language("COMMON_ok")
        BtnSelectAll.Text = Language("COMMON_Select_All")
        btnClearAll.Text = Language("COMMON_Clear_All")
        Me.Text = Language("COMMON_Select_Tables")
    End Sub

    Private Sub Set_CheckBox_Properties(ByVal index As Integer, ByVal table_text As String)
        chk_table(index).AutoSize = False
        chk_table(index).Width = 150
        chk_table(index).Height = 18
        chk_table(index).TextAlign = ContentAlignment.MiddleLeft
        chk_table(index).Text = mySite.LanguageControl.Item(table_text)
        ' The stored array is read by this box's index, so box order must match the table list
        ' order.
        chk_table(index).Checked = (config_set.save_load_set.Item(config_set.comm_set.conn_type).GetHouseSelectedTables(config_set.global_set.Item(config_set.comm_set.conn_type), mySite.current_node.Value.ControllerInfo)(index))
        AddHandler chk_table(index).Click, AddressOf Checked_Changed
    End Sub

    Private Sub frmLoadSettingTables_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Initialize()
    End Sub

    Private Sub BtnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSelectAll.Click
        For i As Integer = 0 To chk_table.Length - 1
            chk_table(i).Checked = True
        Next
    End Sub

    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        For i As Integer = 0 To chk_table.Length - 1
            ' Values are written by position into the array returned for the current farm and
            ' controller.
            config_set.save_load_set.Item(config_set.comm_set.conn_type).GetHouseSelectedTables(config_set.global_set.Item(config_set.comm_set.conn_type), mySite.current_node.Value.ControllerInfo)(i) = chk_table(i).Checked
        Next
        Me.Close()
    End Sub

    Public Sub Checked_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The clicked box is passed to Mark_Tables by its TabIndex, not by its position in the
        ' array.
        mySite.current_node.Value.Mark_Tables(chk_table, CType(sender, CheckBox).TabIndex)
    End Sub

    Private Sub btnClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearAll.Click
        For i As Integer = 0 To chk_table.Length - 1
            ' Changing Checked in code does not raise Click, so Mark_Tables is not called for
            ' these changes.
            chk_table(i).Checked = False
        Next
    End Sub

End Class
