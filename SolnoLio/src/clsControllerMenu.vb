' Loads a comma- or tab-delimited menu file into a table of items, each holding a caption per
' language plus ordering, version, mode and icon fields, then builds menus for one controller from
' it. The constructor reads the file. BuildMenu keeps only rows whose controllermode text fits the
' controller's mode and whose version ranges cover the controller version, using
' MenuSupportedVersionsManager and MenuVersions. It then stores a "Main Menu" table and one table
' per main item in a DataSet. MenuItemsList, the default property and MenuItemsIconID read those
' stored tables, and RemoveMenus deletes items from them. BuildMenu replaces the loaded rows with
' the filtered ones, and a second call fails on the existing "Main Menu" table and returns False.
Imports System.IO
Imports System.Text

Public Class clsControllerMenu
    ''' <summary>
    ''' The column lists must be filled before InitDataTemplates builds both schemas from them, and
    ''' the schemas must exist before LoadMenuFromCSVFile adds rows; a file that cannot be opened
    ''' makes this constructor throw.
    ''' </summary>
    Sub New(ByVal MenuFileName As String)

        ' Language names come first, so a language's position here is also its column index in
        ' every menu table: 0 is the key, 1 is english, and so on. MenuItemsList's LanguageIndex
        ' relies on this.
        LANGUAGE_COLUMNS_NAMES = New List(Of String)(New String() {"key", "english", "danish", "spanish", "polish", "italian", "french", "chinese", "hebrew", "greek", "russian", "portuguese", "japanese"})
        MENUS_INFO_NAMES = New List(Of String)(New String() {"menuid", "parentmenuid", "menulevel", "menuorder", "orderforversion", "orderformode", "controllerversion", "controllermode", "iconid", "andup"})
        ' Parallel to MENUS_INFO_NAMES: "int" makes the column Integer and its text is parsed with
        ' Val, while an empty entry keeps raw text, so controllerversion, controllermode and andup
        ' stay strings.
        MENUS_INFO_TYPE = New List(Of String)(New String() {"int", "int", "int", "int", "int", "int", "", "", "int", ""})

        m_strFileName = MenuFileName
        InitDataTemplates()
        LoadMenuFromCSVFile()
    End Sub

    ''' <summary>
    ''' Because this is the default property, obj(1) gives the main menu's captions taken from
    ''' column 1 of the menu tables.
    ''' </summary>
    Default Public ReadOnly Property MainMenuItemsList(ByVal LanguageIndex As Integer) As List(Of String)
        Get
            Return MenuItemsList("Main Menu", LanguageIndex)
        End Get
    End Property

    ''' <summary>
    ''' Returns one caption per row of the table built for ParentMenu, in the order BuildMenu stored
    ''' them; an unknown or not yet built menu gives an empty list.
    ''' </summary>
    Public ReadOnly Property MenuItemsList(ByVal ParentMenu As String, ByVal LanguageIndex As Integer) As List(Of String)
        Get
            Dim DefaultLanguage As DalnoMex.Lang = DalnoMex.Lang.English
            Dim ItemsList As New List(Of String)
            Dim strItem As String
            Dim MenuTable As DataTable
            Dim intIndex As Integer

            If m_dsMenuTablesHolder.Tables.Contains(ParentMenu) Then
                MenuTable = m_dsMenuTablesHolder.Tables(ParentMenu).Copy
                For intIndex = 0 To MenuTable.Rows.Count - 1
                    strItem = MenuTable.Rows(intIndex)(LanguageIndex)
                    ' An empty caption falls back to the column indexed by DalnoMex.Lang.English,
                    ' so untranslated items still show text.
                    If strItem = "" Then strItem = MenuTable.Rows(intIndex)(DefaultLanguage)
                    ItemsList.Add(strItem)
                Next
            End If
            Return ItemsList
        End Get
    End Property

    ''' <summary>
    ''' Matches MenuItemKey against the english column and returns the first matching row's iconid;
    ''' with no match the result stays 0. The parent table is read without a presence check, so an
    ''' unknown menu name raises an exception.
    ''' </summary>
    Public ReadOnly Property MenuItemsIconID(ByVal ParentMenu As String, ByVal MenuItemKey As String) As Integer
        Get
            Dim MenuTable As DataTable = m_dsMenuTablesHolder.Tables(ParentMenu).Copy

            For intIndex As Integer = 0 To MenuTable.Rows.Count - 1
                If MenuTable.Rows(intIndex)("english") = MenuItemKey Then
                    MenuItemsIconID = MenuTable.Rows(intIndex)("iconid")
                    Exit For
                End If
            Next
        End Get
    End Property

#Region "Defintitions"


#End Region

#Region "Constructors"
    ''' <summary>
    ''' Both tables get identical columns in the same order, language names first and info columns
    ''' after; CopyRow copies by index and depends on this.
    ''' </summary>
    Private Sub InitDataTemplates()
        Dim intCol As Integer


        '-------- add languages columns
        For intCol = 0 To LANGUAGE_COLUMNS_NAMES.Count - 1
            m_dtMenuRowsFromCSV.Columns.Add(LANGUAGE_COLUMNS_NAMES(intCol))
            m_objTempDataTable.Columns.Add(LANGUAGE_COLUMNS_NAMES(intCol))
        Next

        '------ add info columns
        For intCol = 0 To MENUS_INFO_NAMES.Count - 1
            If (MENUS_INFO_TYPE(intCol) = "") Then
                m_objTempDataTable.Columns.Add(MENUS_INFO_NAMES(intCol))
                m_dtMenuRowsFromCSV.Columns.Add(MENUS_INFO_NAMES(intCol))
            Else
                ' intCol is an Integer, so its GetType makes these columns Integer-typed.
                m_dtMenuRowsFromCSV.Columns.Add(MENUS_INFO_NAMES(intCol), intCol.GetType)
                m_objTempDataTable.Columns.Add(MENUS_INFO_NAMES(intCol), intCol.GetType)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Makes two passes over the file: the first only sniffs the encoding and delimiter, the second
    ''' fills m_dtMenuRowsFromCSV. Reading stops at end of data or at a first field of
    ''' END_OF_MENU_ITEMS. The first row read is the header, and later rows are kept only if their
    ''' first field contains Menu_Item.
    ''' </summary>
    Private Sub LoadMenuFromCSVFile()


        Dim strDelimiter As String = ","
        Dim fileEncoding As Text.Encoding
        Dim strFieldsValues() As String
        Dim bytesOrder As FileStream
        Dim bolStartHeader As Boolean
        Dim bolStartHeaderFinished As Boolean
        Dim intLanguageColumnsIndex() As Integer
        Dim intMenuInfoIndex() As Integer
        Dim intLangIndex As Integer
        Dim intInfoIndex As Integer

        intLanguageColumnsIndex = New Integer(LANGUAGE_COLUMNS_NAMES.Count - 1) {}
        intMenuInfoIndex = New Integer(MENUS_INFO_NAMES.Count - 1) {}
        ' True means the next row read is still the header row.
        bolStartHeaderFinished = True
        fileEncoding = Encoding.Default

        ' FileMode.Open throws for a missing file before any Try is entered; the stream serves
        ' only the byte-order check and is closed straight after.
        bytesOrder = New FileStream(m_strFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
        If (bytesOrder.CanSeek = True) Then
            fileEncoding = SetFileEncoding(bytesOrder)
        End If

        bytesOrder.Close()
        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(m_strFileName, fileEncoding)
            MyReader.SetDelimiters(strDelimiter)
            ' The first record is read with commas; a single field means that line has no comma,
            ' so the file is treated as tab-delimited.
            strFieldsValues = MyReader.ReadFields()
            If strFieldsValues.Length = 1 Then
                strDelimiter = vbTab
            End If
        End Using

        Try
            Dim bolFileExists As Boolean
            bolFileExists = My.Computer.FileSystem.FileExists(m_strFileName)
            If bolFileExists = True Then
                Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(m_strFileName, fileEncoding)
                    MyReader.SetDelimiters(strDelimiter)

                    m_dtMenuRowsFromCSV.Clear()
                    While Not MyReader.EndOfData
                        Try
                            strFieldsValues = MyReader.ReadFields
                            If (strFieldsValues(0) = "END_OF_MENU_ITEMS") Then
                                Exit While
                            ElseIf bolStartHeaderFinished = True Then
                                '-------------- Read column headers
                                If strFieldsValues.Length = 1 Then
                                    System.Windows.Forms.MessageBox.Show("There is a delimiter problem in the file")
                                    Return
                                End If
                                ' Column 0 is the item key and is skipped. Each header whose
                                ' lowercased text is one of the language names records its column
                                ' index, in file order.
                                For intCol As Integer = 1 To strFieldsValues.Length - 1
                                    If LANGUAGE_COLUMNS_NAMES.Contains(strFieldsValues(intCol).ToLower) = True Then
                                        intLanguageColumnsIndex(intLangIndex) = intCol
                                        intLangIndex += 1
                                    End If
                                    ' Info columns are found by position, not by header text: file
                                    ' columns 26 to 35 map in order to the ten MENUS_INFO_NAMES,
                                    ' so column 26 feeds menuid and column 35 feeds andup.
                                    If intCol >= 26 And intCol <= 35 Then
                                        intMenuInfoIndex(intInfoIndex) = intCol
                                        intInfoIndex += 1
                                    End If
                                Next
                                bolStartHeaderFinished = False
                            Else
                                If strFieldsValues(0).Contains("Menu_Item") = True Then
                                    Dim NewLine As DataRow
                                    NewLine = m_dtMenuRowsFromCSV.NewRow()
                                    Try
                                        NewLine("KEY") = strFieldsValues(0)
                                        ' Languages are filled by position: the n-th recognised
                                        ' language header feeds the n-th name after key, whatever
                                        ' that header said. With language headers at file columns
                                        ' 3 and 5, english gets field 3, danish gets field 5 and
                                        ' the other ten get an empty string.
                                        For intLangCol As Integer = 1 To intLanguageColumnsIndex.Length - 1
                                            NewLine(LANGUAGE_COLUMNS_NAMES(intLangCol)) = If(intLangCol <= intLangIndex, strFieldsValues(intLanguageColumnsIndex(intLangCol - 1)), "")
                                        Next
                                    Catch ex As Exception
                                        ' A row too short for a recorded index stops the language
                                        ' fill here, keeping captions already set and leaving the
                                        ' rest null; the row is still added.
                                        Debug.WriteLine(ex.ToString)
                                    End Try

                                    For intInfoCol As Integer = 0 To intMenuInfoIndex.Length - 1
                                        Try
                                            If (MENUS_INFO_TYPE(intInfoCol) = "") Then
                                                NewLine(MENUS_INFO_NAMES(intInfoCol)) = strFieldsValues(intMenuInfoIndex(intInfoCol))
                                            Else
                                                ' Val reads the leading number and yields 0 for text
                                                ' that does not start with one, so a blank ordering
                                                ' field becomes 0, which SetItemOrderInMenu treats
                                                ' as unset.
                                                NewLine(MENUS_INFO_NAMES(intInfoCol)) = Val(strFieldsValues(intMenuInfoIndex(intInfoCol)))
                                            End If
                                        Catch ex As Exception
                                            ' Each info column fails on its own, for example on a
                                            ' row shorter than 36 fields, leaving that column null
                                            ' while the rest of the row is kept.
                                            Debug.WriteLine(ex.ToString)
                                        End Try

                                    Next
                                    m_dtMenuRowsFromCSV.Rows.Add(NewLine)
                                End If
                            End If
                        Catch ex As Exception
                            ' Any other error skips only the current line, and reading continues.
                            Debug.WriteLine(ex.ToString)
                        End Try
                    End While

                End Using

            Else
                Return
            End If

        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the first four bytes and picks Encoding.Unicode when they begin with a UTF-8 or UTF-16
    ''' byte-order mark or the big-endian UTF-32 one; any other start keeps Encoding.Default.
    ''' </summary>
    Private Function SetFileEncoding(ByVal file As FileStream) As System.Text.Encoding
        Dim fileEncoding As System.Text.Encoding
        Dim buffer(4) As Byte

        fileEncoding = Encoding.Default
        file.Read(buffer, 0, 4)
        ' And binds tighter than Or in VB, so each And group tests one whole mark.
        If ((buffer(0) = &HEF) And (buffer(1) = &HBB) And (buffer(2) = &HBF) Or (buffer(0) = &HFF) And (buffer(1) = &HFE) Or (buffer(0) = &HFE) And (buffer(1) = &HFF) Or
            (buffer(0) = 0) And (buffer(1) = 0) And (buffer(2) = &HFE) And (buffer(3) = &HFF)) Then
            fileEncoding = Encoding.Unicode
        End If
        Return fileEncoding
    End Function
#End Region

#Region "Enumerators"

    ''' <summary>
    ''' The member's name is matched against each row's controllermode text. As the first member, P
    ''' is the field's value until SetControllerActiveOperationMode assigns another.
    ''' </summary>
    Private Enum ControllerOperationMode
        P
        S
        BRO
        BREE
        ALL
    End Enum

    ''' <summary>
    ''' Names accepted in a row's andup text, one per version entry; EMPTY marks an entry with none
    ''' given.
    ''' </summary>
    Private Enum ControllerUpVersionSupport
        Major
        Minor
        Revision
        ALL
        Down
        NextVersion
        EMPTY
    End Enum

#End Region

#Region "Variables Declarations"
    ''' <summary>
    ''' Indexes into the three-part controller version array: major, minor and revision.
    ''' </summary>
    Private Const MAJOR As Integer = 0
    Private Const MINOR As Integer = 1
    Private Const REVISION As Integer = 2

    Private m_strFileName As String = ""

    ''' <summary>
    ''' Holds every row parsed from the file. After BuildMenu's version filter it holds only the
    ''' rows that passed, so any later build starts from that reduced set.
    ''' </summary>
    Private m_dtMenuRowsFromCSV As New DataTable


    Private m_enumControllerOperationMode As ControllerOperationMode
    ''' <summary>
    ''' Major, minor and revision of the controller, set by BuildMenu.
    ''' </summary>
    Private m_intControlerVersion(2) As Integer

    ''' <summary>
    ''' Built menus, one table per menu: "Main Menu" plus one named by each main item's English
    ''' caption.
    ''' </summary>
    Private m_dsMenuTablesHolder As New DataSet
    ''' <summary>
    ''' Scratch table reused for the filtered rows and for each menu as it is built; menus are
    ''' stored as copies, so clearing it later leaves them intact.
    ''' </summary>
    Private m_objTempDataTable As New DataTable
    ''' <summary>
    ''' Row most recently made by CopyRow; callers add it to m_objTempDataTable themselves.
    ''' </summary>
    Private m_objRow As DataRow

    Private m_enumVersionPart As ControllerUpVersionSupport
    Private m_objMenuSupportedVersions As MenuSupportedVersionsManager


    Private LANGUAGE_COLUMNS_NAMES As List(Of String)
    Private MENUS_INFO_NAMES As List(Of String)
    Private MENUS_INFO_TYPE As List(Of String)

    ''' <summary>
    ''' One major version's supported minors, with the mode text that applies to them; Minors is the
    ''' inclusive range StartMinor to EndMinor, and is empty when StartMinor is greater.
    ''' </summary>
    Private Structure MenuVersions
        Dim Major As Integer
        Dim Mode As String
        Dim MenuName As String

        Dim Minors As List(Of Integer)
        Dim Revisions As List(Of Integer)

        Sub New(ByVal MenuName As String, ByVal Mode As String, ByVal Major As Integer, ByVal StartMinor As Integer, ByVal EndMinor As Integer)

            Me.MenuName = MenuName
            Me.Mode = Mode
            Me.Major = Major

            Minors = New List(Of Integer)
            Revisions = New List(Of Integer)
            For intIndex As Integer = StartMinor To EndMinor
                Minors.Add(intIndex)
            Next

            Minors.Sort()

        End Sub


        Public ReadOnly Property SupportMod() As String
            Get
                Return Mode
            End Get
        End Property

        Public ReadOnly Property MenuMajor() As Integer
            Get
                Return Major
            End Get
        End Property

        ''' <summary>
        ''' Takes the last entry of the ascending Minors list, so an empty range makes this throw.
        ''' </summary>
        Public ReadOnly Property MenuHighsetMinorSupported() As Integer
            Get
                Return Minors(Minors.Count - 1)
            End Get
        End Property


        ''' <summary>
        ''' A range matches when its mode equals Mode exactly or is ALL, S+P or P+S in any case, the
        ''' major is equal and the minor is in the list; the revision is not checked.
        ''' </summary>
        Public Function CheckVersionSupport(ByVal CurrentVersion() As Integer, ByVal Mode As String) As Boolean
            If (Me.Mode <> Mode) And (Me.Mode.ToUpper <> "ALL") And (Me.Mode.ToUpper <> "S+P") And (Me.Mode.ToUpper <> "P+S") Then
                Return False
            ElseIf CurrentVersion(0) <> Major Then
                Return False
            ElseIf Not Minors.Contains(CurrentVersion(1)) Then
                Return False
            End If

            Return True
        End Function


    End Structure


    ''' <summary>
    ''' Decides for one menu row whether the controller's version and mode are supported. The
    ''' version text is a ;-separated list of major.minor starts, each paired with a mode and an
    ''' optional andup entry at the same position. Consecutive starts become MenuVersions ranges,
    ''' and the controller is tested against them in the constructor.
    ''' </summary>
    Private Class MenuSupportedVersionsManager
        Private AllMenuMajorsVersions As List(Of Integer) = New List(Of Integer)
        Private AllMenuMinorsVersions As List(Of Integer) = New List(Of Integer)
        Private AllMenuRevisionsVersions As List(Of Integer) = New List(Of Integer)
        Private AllVersions() As String
        Private VersionParts() As String
        Private ControllerMajorVersion As Integer
        Private ControllerMinorVersion As Integer
        Private ControllerRevisionVersion As Integer
        Private MenuSupportedForVersion As Boolean
        Private VersionToAddSupport As List(Of Integer) = New List(Of Integer)
        Private supportedVersion As Integer


        ''' <summary>
        ''' One entry per version string, EMPTY unless andup names one.
        ''' </summary>
        Private m_listenumAndUp() As ControllerUpVersionSupport
        Private m_strMenuName As String
        Private m_strModes() As String
        Private m_objListMenuVersions As List(Of MenuVersions) = New List(Of MenuVersions)
        Private m_intControlerVersion(2) As Integer
        Private m_strControllerOperationMode As String

        Public Sub New(ByVal MenuName As String, ByVal MenuVersions As String, ByVal ControllerVersion() As Integer, ByVal fAndUp As String, ByVal Modes As String, ByVal ControllerMode As String)

            m_strMenuName = MenuName

            ' ALL in any case supports every version and mode, and no ranges are parsed.
            If (MenuVersions.ToUpper = "ALL") Then

                MenuSupportedForVersion = True
            Else
                m_strModes = Modes.Split(";")
                AllVersions = MenuVersions.Split(";")

                ' AndUp must run before ParseMenuAllAvailableVersion, which reads the parsed
                ' entries.
                AndUp(fAndUp)

                m_intControlerVersion = ControllerVersion
                m_strControllerOperationMode = ControllerMode
                ParseMenuAllAvailableVersion(MenuName, AllVersions, m_strModes)

                ControllerMajorVersion = ControllerVersion(MAJOR)
                ControllerMinorVersion = ControllerVersion(MINOR)
                ControllerRevisionVersion = ControllerVersion(REVISION)
                MenuSupportedForVersion = False

                CheckSupport()

            End If
        End Sub

        ''' <summary>
        ''' Enum.Parse matches case-sensitively by name. The first unknown name, or more names than
        ''' versions, ends parsing silently, leaving earlier entries set and the rest EMPTY.
        ''' </summary>
        Private Sub AndUp(ByVal AndUpDef As String)

            Dim StringList() As String
            ReDim m_listenumAndUp(AllVersions.Length - 1)

            For intCount As Integer = 0 To m_listenumAndUp.Length - 1
                m_listenumAndUp(intCount) = ControllerUpVersionSupport.EMPTY

            Next
            If AndUpDef = "" Then
                Return
            Else

                StringList = AndUpDef.Split(";")
                Try
                    For intCount As Integer = 0 To StringList.Length - 1

                        m_listenumAndUp(intCount) = [Enum].Parse(GetType(ControllerUpVersionSupport), StringList(intCount))

                    Next

                Catch ex As Exception

                End Try

                Return

            End If
        End Sub

        ''' <summary>
        ''' Each version string starts a range that runs until just before the next one, split into
        ''' one MenuVersions per major. For "1.2;2.5" with modes "S;P" and no andup, this gives S
        ''' for 1.2–1.99 and 2.0–2.4, and P for 2.5–2.99.
        ''' </summary>
        Private Sub ParseMenuAllAvailableVersion(ByVal MenuName As String, ByVal AllVersions() As String, ByVal AllModes() As String)
            For intCounter As Integer = 0 To AllVersions.Length - 1
                VersionParts = AllVersions(intCounter).Split(".")
                Dim intHighSideMajor As Integer
                Dim intHighSideMinor As Integer

                If intCounter + 1 < AllVersions.Length Then
                    Dim strHi() As String = AllVersions(intCounter + 1).Split(".")
                    Dim intLowSideMinor As Integer = VersionParts(MINOR)

                    intHighSideMinor = strHi(MINOR)
                    intHighSideMajor = strHi(MAJOR)

                    ' When this entry's andup is Major and the next start has a higher major,
                    ' strHi's major is lowered to this one. intHighSideMajor was read first, so
                    ' the loop bound is unchanged and only the comparisons below see the lower
                    ' value.
                    Dim bolMajorLowerAndUp As Boolean = CInt(VersionParts(0)) < CInt(strHi(0)) And m_listenumAndUp(intCounter) = ControllerUpVersionSupport.Major
                    If (bolMajorLowerAndUp = True) Then
                        strHi(0) = VersionParts(0)
                    End If

                    For intMajor As Integer = VersionParts(MAJOR) To intHighSideMajor
                        ' A next start at minor 0 adds nothing for its own major: "1.2;2.0" yields
                        ' only 1.2–1.99 here, and 2.0 onward comes from the last entry.
                        If (intMajor = strHi(MAJOR) AndAlso strHi(MINOR) = 0) Then
                            Exit For
                        End If

                        intHighSideMinor = strHi(MINOR) - 1

                        ' Majors below the next version's major, or a range whose top falls
                        ' below its start, get minors up to 99.
                        If (intMajor < strHi(MAJOR)) Or (intHighSideMinor < intLowSideMinor) Then
                            intHighSideMinor = 99
                        End If
                        ' Majors after the starting one begin at minor 0.
                        If (intMajor <= strHi(MAJOR) And intMajor > VersionParts(MAJOR)) Then
                            intLowSideMinor = 0
                        End If

                        Dim objVersion As New MenuVersions(MenuName, AllModes(intCounter), intMajor, intLowSideMinor, intHighSideMinor)
                        m_objListMenuVersions.Add(objVersion)

                    Next

                Else
                    ' The last start always runs to minor 99 unless its andup is Down.
                    intHighSideMinor = 99
                    ' Down limits the last range to its own minor, so "3.4" covers only 3.4. The
                    ' entry tested is the one at the last mode's position.
                    If (m_listenumAndUp(AllModes.Length - 1) = ControllerUpVersionSupport.Down) Then 'lower only
                        intHighSideMinor = VersionParts(1)
                    End If

                    Dim objVersion As New MenuVersions(MenuName, AllModes(AllModes.Length - 1), VersionParts(MAJOR), VersionParts(MINOR), intHighSideMinor)
                    m_objListMenuVersions.Add(objVersion)
                End If


            Next

        End Sub

        ''' <summary>
        ''' Tries every range first; if none matches, the last range may still extend support
        ''' upward. Its mode must equal the controller mode or be ALL. Then a higher controller
        ''' major passes for any andup except EMPTY and Down, and a minor above the last range's
        ''' highest passes for ALL or Minor. For example, version "2.5" with andup Minor accepts
        ''' controller 3.0 and 2.120 but not 1.9.
        ''' </summary>
        Private Sub CheckSupport()

            For intIndex As Integer = 0 To m_objListMenuVersions.Count - 1
                If MenuSupportedForVersion = False Then
                    MenuSupportedForVersion = m_objListMenuVersions(intIndex).CheckVersionSupport(m_intControlerVersion, m_strControllerOperationMode)
                End If

            Next
            If MenuSupportedForVersion = False Then

                If (m_strControllerOperationMode <> m_objListMenuVersions(m_objListMenuVersions.Count - 1).SupportMod) And (m_objListMenuVersions(m_objListMenuVersions.Count - 1).SupportMod.ToUpper <> "ALL") Then
                    ' not suspport
                    MenuSupportedForVersion = False
                    Return
                End If

                If m_intControlerVersion(MAJOR) > m_objListMenuVersions(m_objListMenuVersions.Count - 1).MenuMajor And m_listenumAndUp(m_listenumAndUp.Length - 1) <> ControllerUpVersionSupport.EMPTY And m_listenumAndUp(m_listenumAndUp.Length - 1) <> ControllerUpVersionSupport.Down Then
                    MenuSupportedForVersion = True

                    Return
                End If

                If m_intControlerVersion(MINOR) > m_objListMenuVersions(m_objListMenuVersions.Count - 1).MenuHighsetMinorSupported And (m_listenumAndUp(m_listenumAndUp.Length - 1) = ControllerUpVersionSupport.ALL Or m_listenumAndUp(m_listenumAndUp.Length - 1) = ControllerUpVersionSupport.Minor) Then
                    MenuSupportedForVersion = True
                Else
                    ' not suspport
                End If

            Else
                'support
            End If

        End Sub


        Public Function IsMenuRelevenatForControllerVersion() As Boolean
            Return MenuSupportedForVersion
        End Function


    End Class

#End Region

    ''' <summary>
    ''' Maps the controller type to the mode used for row filtering. Unlisted types, and an
    ''' unmatched ControllerMode for the two vent-mode types, leave the previous mode in place.
    ''' </summary>
    Private Sub SetControllerActiveOperationMode(ByVal ControllerType As DalnoMex.ControllerType, ByVal ControllerMode As String)
        Select Case ControllerType
            Case DalnoMex.ControllerType.BRiZA, DalnoMex.ControllerType.eBRiZA, DalnoMex.ControllerType.BROEEprom, DalnoMex.ControllerType.RSC2B
                m_enumControllerOperationMode = ControllerOperationMode.BRO
            Case DalnoMex.ControllerType.BREE, DalnoMex.ControllerType.eBREE, DalnoMex.ControllerType.RSC2BRE
                m_enumControllerOperationMode = ControllerOperationMode.BREE
            Case DalnoMex.ControllerType.BROEEpromC, DalnoMex.ControllerType.BREEC
                ' The callers pass the vent mode's name.
                Select Case ControllerMode
                    Case DalnoMex.VentMode.S.ToString
                        m_enumControllerOperationMode = ControllerOperationMode.S
                    Case DalnoMex.VentMode.P.ToString
                        m_enumControllerOperationMode = ControllerOperationMode.P

                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Copies values by column index, so the source row must share m_objTempDataTable's column
    ''' order, as InitDataTemplates sets up for m_dtMenuRowsFromCSV.
    ''' </summary>
    Private Sub CopyRow(ByVal inputRow As DataRow)
        Dim intColumnIndex As Integer
        m_objRow = m_objTempDataTable.NewRow

        For intColumnIndex = 0 To m_objTempDataTable.Columns.Count - 1
            m_objRow(intColumnIndex) = inputRow(intColumnIndex)
        Next
    End Sub

    ''' <summary>
    ''' The mode filter runs first, and only its survivors reach the version check.
    ''' </summary>
    Private Sub FilterTheMenuRowsByModeAndVersionOfController()
        Dim rowsFilteredByMode() As DataRow

        rowsFilteredByMode = GetMenuRowsByMode()
        GetMenuRowsByVersion(rowsFilteredByMode)
    End Sub

    Private Function GetMenuRowsByMode() As DataRow()
        Dim strFilterStatement As String = "controllermode='ALL'"
        Dim rowsByMode() As DataRow
        If (m_enumControllerOperationMode <> ControllerOperationMode.ALL) Then
            ' The LIKE clause keeps rows listing several modes: with mode S, "S+P" matches, as
            ' does any text containing S.
            strFilterStatement &= " or controllermode='" & m_enumControllerOperationMode.ToString & "' or controllermode LIKE '%" & m_enumControllerOperationMode.ToString & "%'"
        Else
            ' Rows with an empty controllermode are kept only when the mode is ALL.
            strFilterStatement &= " or controllermode=''"
        End If


        rowsByMode = m_dtMenuRowsFromCSV.Select(strFilterStatement)

        Return rowsByMode
    End Function

    ''' <summary>
    ''' Builds a MenuSupportedVersionsManager per row, passing column 1, the english caption, as its
    ''' name, and keeps the rows it accepts. Any exception while checking, such as one from an empty
    ''' controllerversion, silently drops the row.
    ''' </summary>
    Private Sub GetMenuRowsByVersion(ByVal MenuRows() As DataRow)
        Dim MenuRowNotInVersion As New List(Of DataRow)
        Dim intNumOfAllowedRows As Integer = 0
        m_objTempDataTable.Clear()

        For Each row As DataRow In MenuRows
            m_objRow = m_objTempDataTable.NewRow
            Try

                m_objMenuSupportedVersions = New MenuSupportedVersionsManager(row(1), row("controllerversion"), m_intControlerVersion, row("andup"), row("ControllerMode"), m_enumControllerOperationMode.ToString)

                If (m_objMenuSupportedVersions.IsMenuRelevenatForControllerVersion = True) Then
                    CopyRow(row)
                    m_objTempDataTable.Rows.Add(m_objRow)
                End If
            Catch ex As Exception
            End Try
        Next


        ' The loaded table is swapped for a copy of the survivors, so the main menu and submenus
        ' are built only from accepted rows.
        m_dtMenuRowsFromCSV = Nothing
        m_dtMenuRowsFromCSV = m_objTempDataTable.Copy
    End Sub

    ''' <summary>
    ''' xx accepts any revision and an equal revision is accepted; a higher controller revision
    ''' passes only when AndUp is ALL or Revision. For example, menu "3" with controller 5 passes
    ''' for Revision and fails for an empty AndUp.
    ''' </summary>
    Private Function CheckRevisionVersion(ByVal ControllerRevisionVersion As Integer, ByVal MenuRevisionVersion As String, ByVal AndUp As String) As Boolean


        If MenuRevisionVersion = "xx" Then
            Return True
        ElseIf ControllerRevisionVersion > Val(MenuRevisionVersion) Then
            If (AndUp = "ALL") Or (AndUp = "Revision") Then
                Return True

            End If
        ElseIf ControllerRevisionVersion = Val(MenuRevisionVersion) Then
            Return True
        End If


        Return False
    End Function

    ''' <summary>
    ''' The position is orderformode if nonzero, else orderforversion if nonzero, else menuorder;
    ''' menuorder 4, orderforversion 2 and orderformode 0 give 2.
    ''' </summary>
    Private Sub SetItemOrderInMenu(ByRef OrderedMenu As SortedList, ByVal MenuItem As DataRow)
        Dim intOrder As Integer


        intOrder = MenuItem(MENUS_INFO_NAMES(3))

        If MenuItem(MENUS_INFO_NAMES(5)) <> 0 Then
            intOrder = MenuItem(MENUS_INFO_NAMES(5))

        ElseIf MenuItem(MENUS_INFO_NAMES(4)) <> 0 Then
            intOrder = MenuItem(MENUS_INFO_NAMES(4))
        End If

        AddSubMenuItem(OrderedMenu, intOrder, MenuItem(MENUS_INFO_NAMES(0)))
    End Sub

    ''' <summary>
    ''' Top-level items are those with parentmenuid 0. They are keyed by menuorder in a SortedList,
    ''' so two with the same order throw and BuildMenu returns False; unlike submenus, no shifting
    ''' is applied.
    ''' </summary>
    Private Sub BuildMainMenuTable()
        Dim FilteredRascerRows() As DataRow
        Dim SortNodesList As New SortedList
        Dim SortMenuList As New SortedList
        Dim ex As Exception

        Try
            FilteredRascerRows = m_dtMenuRowsFromCSV.Select("parentmenuid='0'", "menuorder")
        Catch ex
        End Try


        m_objTempDataTable.TableName = "Main Menu"
        For Each subItem As DataRow In FilteredRascerRows

            SortNodesList.Add(Val(subItem(MENUS_INFO_NAMES(3))), subItem(MENUS_INFO_NAMES(0)))
        Next
        m_objTempDataTable.Clear()


        For i As Integer = 0 To SortNodesList.Count - 1

            ' Rows are re-selected by id, so the stored table follows the sorted order rather than
            ' the file order.
            FilteredRascerRows = m_dtMenuRowsFromCSV.Select("MenuID='" & SortNodesList.GetByIndex(i) & "'")
            For Each row As DataRow In FilteredRascerRows
                CopyRow(row)
                m_objTempDataTable.Rows.Add(m_objRow)
            Next
        Next
        m_dsMenuTablesHolder.Tables.Add(m_objTempDataTable.Copy)
    End Sub

    ''' <summary>
    ''' Builds the table for one main item's children, named by its English caption. An item with no
    ''' children still gets an empty table, and a duplicate name is logged while that table is not
    ''' added.
    ''' </summary>
    Private Sub BuildMenuTable(ByVal ParentMenu As Integer, ByVal ParentMenuName As String)
        Dim FilteredRascerRows() As DataRow
        FilteredRascerRows = m_dtMenuRowsFromCSV.Select("ParentMenuID='" & ParentMenu & "'", "MenuOrder")
        Dim SortMenuList As New SortedList
        ' Rows arrive sorted by MenuOrder, and AddSubMenuItem resolves colliding positions.
        For Each subItem As DataRow In FilteredRascerRows
            SetItemOrderInMenu(SortMenuList, subItem)


        Next
        m_objTempDataTable.Clear()
        m_objTempDataTable.TableName = ParentMenuName


        For intIndex As Integer = 0 To SortMenuList.Count - 1
            FilteredRascerRows = m_dtMenuRowsFromCSV.Select("MenuID='" & SortMenuList.GetByIndex(intIndex) & "'")

            For Each row As DataRow In FilteredRascerRows
                CopyRow(row)
                m_objTempDataTable.Rows.Add(m_objRow)

            Next
        Next

        Try
            m_dsMenuTablesHolder.Tables.Add(m_objTempDataTable.Copy)

        Catch ex As Exception
            Debug.WriteLine("ERROR IN BuildMenuTable: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Inserts at MenuItemIKey and pushes the contiguous run of occupied keys from there up by one.
    ''' With 2→A, 3→B and 5→C, adding X at 2 gives 2→X, 3→A, 4→B and 5→C, so among equal positions
    ''' the item added last comes first.
    ''' </summary>
    Private Sub AddSubMenuItem(ByRef SortList As SortedList, ByVal MenuItemIKey As Integer, ByVal MenuItemID As Object)

        Dim ListOfNames As New List(Of String)
        Dim ListOfPositions As New List(Of Integer)
        Dim intCurrentKey As Integer

        intCurrentKey = MenuItemIKey
        While SortList.ContainsKey(intCurrentKey) = True
            ListOfPositions.Add(intCurrentKey + 1)
            ListOfNames.Add(SortList(intCurrentKey))
            SortList.Remove(intCurrentKey)
            intCurrentKey += 1
        End While
        SortList.Add(MenuItemIKey, MenuItemID)
        For inIndex As Integer = 0 To ListOfPositions.Count - 1
            SortList.Add(ListOfPositions(inIndex), ListOfNames(inIndex))
        Next

    End Sub

    ''' <summary>
    ''' Must run after construction and before the caption and icon properties, which read only the
    ''' tables built here. The steps run in order: mode, row filtering, main menu, then one table
    ''' per main item from its menuid and English caption. Any exception returns False and keeps
    ''' whatever tables were already added.
    ''' </summary>
    Public Function BuildMenu(ByVal ControllerType As DalnoMex.ControllerType, ByVal controllerVersion() As Integer, ByVal ControllerMode As String) As Boolean


        Try
            m_intControlerVersion = controllerVersion

            SetControllerActiveOperationMode(ControllerType, ControllerMode)

            FilterTheMenuRowsByModeAndVersionOfController()

            BuildMainMenuTable()

            Dim MenuTable As DataTable = m_dsMenuTablesHolder.Tables("Main Menu").Copy


            For Each row As DataRow In MenuTable.Rows
                BuildMenuTable(row(MENUS_INFO_NAMES(0)), row(LANGUAGE_COLUMNS_NAMES(1)))

            Next


            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Takes built items out of their menus. Each pair holds the parent menu's English caption
    ''' and the item's; an empty pair is skipped.
    ''' </summary>
    Public Sub RemoveMenus(ByVal ParamArray MenuItems As String()())
        For Each strPair As String() In MenuItems
            ' Pairs shorter than two, or naming a menu with no table, are skipped.
            If strPair.Length < 2 OrElse Not m_dsMenuTablesHolder.Tables.Contains(strPair(0)) Then Continue For
            ' Single quotes are doubled so that a caption containing one still forms a valid
            ' filter.
            For Each row As DataRow In m_dsMenuTablesHolder.Tables(strPair(0)).Select("english='" & strPair(1).Replace("'", "''") & "'")
                row.Delete()
            Next
            ' AcceptChanges removes the deleted rows for good; left in the Deleted state, they
            ' would still be copied by MenuItemsList, and reading them would throw.
            m_dsMenuTablesHolder.Tables(strPair(0)).AcceptChanges()
        Next
    End Sub

End Class
