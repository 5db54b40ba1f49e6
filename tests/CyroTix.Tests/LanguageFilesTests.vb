''' <summary>
''' The language file the program ships (LanguageFiles\Common.csv beside it), read as the program
''' reads it (DalnoMex Utilities.Load_International_Msg into a LanguageCollection), holds the keys the
''' main screens and tables look up.
''' </summary>
Public Class LanguageFilesTests

    Private Shared Function ShippedLanguage() As DalnoMex.LanguageCollection
        Return DalnoMex.Utilities.Load_International_Msg(DalnoMex.Lang.ENGLISH, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LanguageFiles", CyroTix.modGlobals.LANGUAGE_FILE))
    End Function

    <Fact>
    Public Sub EveryMainScreenItemHasANameAndTheRSC2MainScreenShowsItsTexts()
        Dim objLanguage As DalnoMex.LanguageCollection = ShippedLanguage()
        ' The Platinum main screen names each of its items "DeviceGroup_" and the item's key.
        For Each enumKey As DalnoMex.MainScreenParametersKeys In [Enum].GetValues(GetType(DalnoMex.MainScreenParametersKeys))
            Assert.NotEqual("", CStr(objLanguage("DeviceGroup_" & enumKey.ToString)))
        Next
        Dim objMainScreen As New RSC2_Tables.MainScreen
        objMainScreen.LangCollection = objLanguage
        Assert.Equal("Off", objMainScreen.AlarmStatus)
        Assert.Equal("Broiler", objMainScreen.ScaleType_1(10))
    End Sub

    <Fact>
    Public Sub TheRSC2CurveAndScaleChoicesHaveTexts()
        Dim objLanguage As DalnoMex.LanguageCollection = ShippedLanguage()
        ' The System Parameter tables list a curve per name of the model's curve enum.
        For Each enumCurves As Type In {GetType(DalnoMex.eBroilerCurveTypes), GetType(DalnoMex.eBreederCurveTypes), GetType(DalnoMex.eTurkeyCurveTypes)}
            For Each strCurve As String In [Enum].GetNames(enumCurves)
                Assert.NotEqual("", CStr(objLanguage(strCurve)))
            Next
        Next
        ' The Flock table's scale types are the eScaleType values.
        For Each byteScaleType As Byte In [Enum].GetValues(GetType(RSC2_Tables.MainScreen.eScaleType))
            Assert.NotEqual("", CStr(objLanguage("RSC2_ScaleType" & byteScaleType)))
        Next
    End Sub

End Class
