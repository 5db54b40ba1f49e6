Imports DalnoMex
Imports Ralsator
Public Class HK_Light
    Inherits Controller_403_Tables.HK_Light

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Generic Table constructor
    ''' </summary>
    ''' <param name="TablePreferncesSet">Table Preferences XmlNodeList</param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Cleared so the relay names LIGHT1 to LIGHT4 replace any entries added by the
        ' base initialization, in enum order.
        m_strListLightMultiLang.Clear()

        ' From Light 1 to Light 10 on controller
        For t As modConsts.Relays = modConsts.Relays.LIGHT1 To modConsts.Relays.LIGHT4
            m_strListLightMultiLang.Add(GetRelayLanguageString(t))
        Next
    End Sub

End Class
