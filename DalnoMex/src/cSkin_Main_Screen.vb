''' <summary>
''' Holds program-wide constants and data-folder paths, plus skin structures that keep one color or
''' font entry per connection type. The colors and Fonts arrays start unallocated, so Initialize
''' must size each one to NUM_OF_CONNECTIONS_TYPE entries before copy_exist_set writes into it.
''' copy_exist_set then walks a stored set index by index and takes each entry that has_valid_value
''' accepts, keeping the current entry otherwise. MainScreenParameterDefinition is a plain value
''' record for one main-screen parameter and whether it is displayed.
''' </summary>
Public Module modConsts
    ' Max Controllers
    Public Const MAX_CONTROLLERS As Byte = 63
    Public Const MAX_SECONDERY3_CONTROLLERS As Byte = 4
    Public Const COMM_ALARM As Short = 5
    Public Const TOTAL_MENUS As Short = 24
    Public Const NUM_OF_LAYERS As Short = 4
    ''' <summary>
    ''' Sets the length of every skin array: Initialize uses NUM_OF_CONNECTIONS_TYPE - 1 = 5 as the
    ''' upper bound, which gives indexes 0 to 5 and matches the VBFixedArray(5) bounds below.
    ''' </summary>
    Public Const NUM_OF_CONNECTIONS_TYPE As Short = 6
    ' Folders
    Public ApplicationDataFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & My.Application.Info.ProductName & "\"
    Public LanguageFolder As String = ApplicationDataFolder & "LanguageFiles\"
    Public SettingFolder As String = ApplicationDataFolder & "Setting\"
    Public DBFolder As String = ApplicationDataFolder & "DB\"
    Public HistoryFolder As String = ApplicationDataFolder & "History\"
    Public LogsFolder As String = ApplicationDataFolder & "Logs\"
    Public OfflineFolder As String = ApplicationDataFolder & "Offline\"
    Public SkinFolder As String = ApplicationDataFolder & "Skins\"
    Public VisionFolder As String = ApplicationDataFolder & "Vision\"
    Public ManualsFolder As String = ApplicationDataFolder & "Manuals\"
    Public UpdateFolder As String = ApplicationDataFolder & "Update\"
    ''' <summary>
    ''' Must follow SkinFolder because it reads that field during initialization. It has no trailing
    ''' backslash, so appending a name gives an entry inside Skins whose name starts with Skin, not
    ''' a path inside a Skin subfolder.
    ''' </summary>
    Public SpecialSkinFolder As String = SkinFolder & "Skin"
End Module
''' <summary>
''' Each array holds one color value per connection type. VBFixedArray only records the bound for VB
''' file I/O and does not allocate, so a fresh instance has Nothing arrays until Initialize runs.
''' </summary>
<Serializable()> Public Structure colors
    <VBFixedArray(5)> Dim TableCaptionBackColor() As Integer            ' Back color of table caption
    <VBFixedArray(5)> Dim TableCaptionForeColor() As Integer            ' Fore color of table caption
    <VBFixedArray(5)> Dim ColCaptionBackColor() As Integer              ' Back color of colum caption in table
    <VBFixedArray(5)> Dim ColCaptionForeColor() As Integer              ' Fore color of colum caption in table
    <VBFixedArray(5)> Dim OddRowsBackColor() As Integer                 ' Rows back color (odd rows)
    <VBFixedArray(5)> Dim EvenRowsBackColor() As Integer                ' Rows back color (even rows)
    <VBFixedArray(5)> Dim OddRowsForeColor() As Integer                 ' Rows Fore Color (odd rows)
    <VBFixedArray(5)> Dim EvenRowsForeColor() As Integer                ' Rows back color (even rows)
    <VBFixedArray(5)> Dim MainFirstBackColor() As Integer               ' Back color of First line  main screen object
    <VBFixedArray(5)> Dim MainFirstForeColor() As Integer               ' Fore color of First line  main screen object
    <VBFixedArray(5)> Dim MainSecondBackColor() As Integer              ' Back color of Second line  main screen object
    <VBFixedArray(5)> Dim MainSecondForeColor() As Integer              ' Fore color of Second line  main screen object
    <VBFixedArray(5)> Dim MainThirdBackColor() As Integer               ' Back color of Third line  main screen object
    <VBFixedArray(5)> Dim MainThirdForeColor() As Integer               ' Fore color of Third line  main screen object
    <VBFixedArray(5)> Dim AlarmBackColor() As Integer                   ' Back color of alarm window
    <VBFixedArray(5)> Dim AlarmForeColor() As Integer                   ' Fore color of alarm window
    ''' <summary>
    ''' ReDim without Preserve allocates new zero-filled arrays, so calling this again discards
    ''' every color already stored in this instance.
    ''' </summary>
    Sub Initialize()
        ReDim TableCaptionBackColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim TableCaptionForeColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim ColCaptionBackColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim ColCaptionForeColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim OddRowsBackColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim EvenRowsBackColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim OddRowsForeColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim EvenRowsForeColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim MainFirstBackColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim MainFirstForeColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim MainSecondBackColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim MainSecondForeColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim MainThirdBackColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim MainThirdForeColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim AlarmBackColor(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim AlarmForeColor(NUM_OF_CONNECTIONS_TYPE - 1)

    End Sub
    ''' <summary>
    ''' Merges a stored color set into this one. The loop length comes from
    ''' exist_set.TableCaptionBackColor, so every array of exist_set and of this instance must hold
    ''' at least that many entries, and this instance must be initialized first. An entry is copied
    ''' only when has_valid_value returns True for it with 0 as the second argument; otherwise the
    ''' current value is kept. As a structure method, it changes only the variable it is called on.
    ''' </summary>
    Sub copy_exist_set(ByVal exist_set As colors)
        For i As Integer = 0 To exist_set.TableCaptionBackColor.Length - 1
            Dim ret As Boolean
            ret = has_valid_value(exist_set.TableCaptionBackColor(i), 0)
            If ret Then Me.TableCaptionBackColor(i) = exist_set.TableCaptionBackColor(i)
            ret = has_valid_value(exist_set.TableCaptionForeColor(i), 0)
            If ret Then Me.TableCaptionForeColor(i) = exist_set.TableCaptionForeColor(i)
            ret = has_valid_value(exist_set.ColCaptionBackColor(i), 0)
            If ret Then Me.ColCaptionBackColor(i) = exist_set.ColCaptionBackColor(i)
            ret = has_valid_value(exist_set.ColCaptionForeColor(i), 0)
            If ret Then Me.ColCaptionForeColor(i) = exist_set.ColCaptionForeColor(i)
            ret = has_valid_value(exist_set.OddRowsBackColor(i), 0)
            If ret Then Me.OddRowsBackColor(i) = exist_set.OddRowsBackColor(i)
            ret = has_valid_value(exist_set.EvenRowsBackColor(i), 0)
            If ret Then Me.EvenRowsBackColor(i) = exist_set.EvenRowsBackColor(i)
            ret = has_valid_value(exist_set.OddRowsForeColor(i), 0)
            If ret Then Me.OddRowsForeColor(i) = exist_set.OddRowsForeColor(i)
            ret = has_valid_value(exist_set.EvenRowsForeColor(i), 0)
            If ret Then Me.EvenRowsForeColor(i) = exist_set.EvenRowsForeColor(i)
            ret = has_valid_value(exist_set.MainFirstBackColor(i), 0)
            If ret Then Me.MainFirstBackColor(i) = exist_set.MainFirstBackColor(i)
            ret = has_valid_value(exist_set.MainFirstForeColor(i), 0)
            If ret Then Me.MainFirstForeColor(i) = exist_set.MainFirstForeColor(i)
            ret = has_valid_value(exist_set.MainSecondBackColor(i), 0)
            If ret Then Me.MainSecondBackColor(i) = exist_set.MainSecondBackColor(i)
            ret = has_valid_value(exist_set.MainSecondForeColor(i), 0)
            If ret Then Me.MainSecondForeColor(i) = exist_set.MainSecondForeColor(i)
            ret = has_valid_value(exist_set.MainThirdBackColor(i), 0)
            If ret Then Me.MainThirdBackColor(i) = exist_set.MainThirdBackColor(i)
            ret = has_valid_value(exist_set.MainThirdForeColor(i), 0)
            If ret Then Me.MainThirdForeColor(i) = exist_set.MainThirdForeColor(i)
            ret = has_valid_value(exist_set.AlarmBackColor(i), 0)
            If ret Then Me.AlarmBackColor(i) = exist_set.AlarmBackColor(i)
            ret = has_valid_value(exist_set.AlarmForeColor(i), 0)
            If ret Then Me.AlarmForeColor(i) = exist_set.AlarmForeColor(i)
        Next
    End Sub
End Structure
''' <summary>
''' Same layout as colors: one font size, style and name per connection type for four screen areas,
''' with arrays allocated only by Initialize.
''' </summary>
<Serializable()> Public Structure Fonts
    <VBFixedArray(5)> Dim Main_Screen_FontSize() As Single                                ' Fonts size of Main Screen
    <VBFixedArray(5)> Dim Main_Screen_FontStyle() As System.Drawing.FontStyle             ' Fonts style of main screen
    <VBFixedArray(5)> Dim Main_Screen_FontName() As String                                ' Fonts name of main screeen
    <VBFixedArray(5)> Dim Tables_FontSize() As Single                                     ' Fonts size of  Tables 
    <VBFixedArray(5)> Dim Tables_FontStyle() As System.Drawing.FontStyle                  ' Fonts style of Tables
    <VBFixedArray(5)> Dim Tables_FontName() As String                                     ' Fonts name of tables
    <VBFixedArray(5)> Dim Menus_FontSize() As Single                                      'fonts size of menu
    <VBFixedArray(5)> Dim Menus_FontStyle() As System.Drawing.FontStyle                   ' fonts style of menu
    <VBFixedArray(5)> Dim Menus_FontName() As String                                      ' fonts name of menu
    <VBFixedArray(5)> Dim TableCaption_FontSize() As Single                               ' fonts size of table caption
    <VBFixedArray(5)> Dim TableCaption_FontStyle() As System.Drawing.FontStyle            ' fonts style of table caption
    <VBFixedArray(5)> Dim TableCaption_FontName() As String                               ' Fonts name of table caption
    ''' <summary>
    ''' With MenusPortionOnly True, only the menu and table caption arrays are reallocated, and the
    ''' main screen and table arrays keep their values. copy_exist_set relies on this when a stored
    ''' set has no menu fonts.
    ''' </summary>
    Sub Initialize(Optional ByVal MenusPortionOnly As Boolean = False)
        If Not MenusPortionOnly Then
            ReDim Main_Screen_FontSize(NUM_OF_CONNECTIONS_TYPE - 1)
            ReDim Main_Screen_FontStyle(NUM_OF_CONNECTIONS_TYPE - 1)
            ReDim Main_Screen_FontName(NUM_OF_CONNECTIONS_TYPE - 1)
            ReDim Tables_FontSize(NUM_OF_CONNECTIONS_TYPE - 1)
            ReDim Tables_FontStyle(NUM_OF_CONNECTIONS_TYPE - 1)
            ReDim Tables_FontName(NUM_OF_CONNECTIONS_TYPE - 1)
        End If
        ReDim Menus_FontSize(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim Menus_FontStyle(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim Menus_FontName(NUM_OF_CONNECTIONS_TYPE - 1)
        
        ReDim TableCaption_FontSize(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim TableCaption_FontStyle(NUM_OF_CONNECTIONS_TYPE - 1)
        ReDim TableCaption_FontName(NUM_OF_CONNECTIONS_TYPE - 1)

    End Sub
    ''' <summary>
    ''' Merges a stored font set. Both loops run over exist_set.Main_Screen_FontName, so this
    ''' instance must already be initialized and exist_set's arrays must be at least that long. A
    ''' stored set without that array leaves this instance unchanged.
    ''' </summary>
    Sub copy_exist_set(ByVal exist_set As Fonts)
        Dim ok As Boolean = True
        If IsNothing(exist_set.Main_Screen_FontName) Then Exit Sub
        ' A stored set without menu fonts gets fresh menu and caption arrays seeded from its table
        ' fonts. ok turns False so the later loop does not read the missing arrays. Example:
        ' Tables_FontSize(2) = 9 makes both Me.Menus_FontSize(2) and Me.TableCaption_FontSize(2)
        ' equal 9, and they stay 9.
        If exist_set.Menus_FontName Is Nothing Then
            Initialize(True)
            ok = False
            ' The arrays just reallocated hold NUM_OF_CONNECTIONS_TYPE entries, so a stored set
            ' longer than that would index past their end.
            For i As Integer = 0 To exist_set.Main_Screen_FontName.Length - 1
                Me.Menus_FontSize(i) = exist_set.Tables_FontSize(i)
                Me.Menus_FontStyle(i) = exist_set.Tables_FontStyle(i)
                Me.Menus_FontName(i) = exist_set.Tables_FontName(i)
                Me.TableCaption_FontSize(i) = exist_set.Tables_FontSize(i)
                Me.TableCaption_FontStyle(i) = exist_set.Tables_FontStyle(i)
                Me.TableCaption_FontName(i) = exist_set.Tables_FontName(i)
            Next
        End If
        For i As Integer = 0 To exist_set.Main_Screen_FontName.Length - 1
            Dim ret As Boolean
            ' The third argument to has_valid_value differs by field kind: 11 for sizes,
            ' FontStyle.Bold for main screen and menu styles, FontStyle.Regular for table and
            ' caption styles, and the font name for names. A source value is copied only when the
            ' call returns True.
            ret = has_valid_value(exist_set.Main_Screen_FontSize(i), 0, 11)
            If ret Then Me.Main_Screen_FontSize(i) = exist_set.Main_Screen_FontSize(i)
            ret = has_valid_value(exist_set.Main_Screen_FontStyle(i), Nothing, FontStyle.Bold)
            If ret Then Me.Main_Screen_FontStyle(i) = exist_set.Main_Screen_FontStyle(i)
            ret = has_valid_value(exist_set.Main_Screen_FontName(i), "", "Arial Unicode MS")
            If ret Then Me.Main_Screen_FontName(i) = exist_set.Main_Screen_FontName(i)

            ret = has_valid_value(exist_set.Tables_FontSize(i), 0, 11)
            If ret Then Me.Tables_FontSize(i) = exist_set.Tables_FontSize(i)
            ret = has_valid_value(exist_set.Tables_FontStyle(i), Nothing, FontStyle.Regular)
            If ret Then Me.Tables_FontStyle(i) = exist_set.Tables_FontStyle(i)
            ret = has_valid_value(exist_set.Tables_FontName(i), "", "Arial Unicode MS")
            If ret Then Me.Tables_FontName(i) = exist_set.Tables_FontName(i)
            ' Skipped when the menu and caption entries were seeded from table fonts above,
            ' because exist_set has no menu or caption arrays to read.
            If ok Then
                ret = has_valid_value(exist_set.Menus_FontSize(i), 0, 11)
                If ret Then Me.Menus_FontSize(i) = exist_set.Menus_FontSize(i)
                ret = has_valid_value(exist_set.Menus_FontStyle(i), Nothing, FontStyle.Bold)
                If ret Then Me.Menus_FontStyle(i) = exist_set.Menus_FontStyle(i)
                ret = has_valid_value(exist_set.Menus_FontName(i), "", "Arial Unicode MS")
                If ret Then Me.Menus_FontName(i) = exist_set.Menus_FontName(i)

                ret = has_valid_value(exist_set.TableCaption_FontSize(i), 0, 11)
                If ret Then Me.TableCaption_FontSize(i) = exist_set.TableCaption_FontSize(i)
                ret = has_valid_value(exist_set.TableCaption_FontStyle(i), Nothing, FontStyle.Regular)
                If ret Then Me.TableCaption_FontStyle(i) = exist_set.TableCaption_FontStyle(i)
                ret = has_valid_value(exist_set.TableCaption_FontName(i), "", "Arial Unicode MS")
                If ret Then Me.TableCaption_FontName(i) = exist_set.TableCaption_FontName(i)

            End If
        
        Next
    End Sub

End Structure
''' <summary>
''' A value type, so Copy and UpdateDisplayStatus change only the variable they are called on.
''' Calling them on a copy, such as an item read from a list, leaves the stored item unchanged.
''' </summary>
Public Structure MainScreenParameterDefinition
    Public ParameterName As String
    Public ParameterKey As String
    Public ParameterIsDisplay As Boolean
    Public IsRelevant As Boolean
    ''' <summary>
    ''' Copies all four fields one by one; for this structure the result is the same as assigning
    ''' Src directly.
    ''' </summary>
    Public Sub Copy(ByVal Src As MainScreenParameterDefinition)
        Me.ParameterName = Src.ParameterName
        Me.ParameterKey = Src.ParameterKey
        Me.ParameterIsDisplay = Src.ParameterIsDisplay
        Me.IsRelevant = Src.IsRelevant
    End Sub
    Public Sub UpdateDisplayStatus(ByVal value As Boolean)
        Me.ParameterIsDisplay = value
    End Sub

End Structure
