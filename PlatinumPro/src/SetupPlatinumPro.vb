' Adapts the shared Setup table for broiler and layer controllers. SetupBroiler turns the
' natural-ventilation cell into a combo box whose choices depend on the table version and
' controller type. It then writes the stored setting into that cell as language text. SetupLayers
' drops one parameter label and moves the tunnel and history-resolution rows. For table version 1
' it also removes one row.
Imports SolnoLio
Imports ControllerConfiguration
Imports DalnoMex
Imports DevicesGroupsManager
Imports GenericsHelper2_23.GenericsHelper2_23

Public Class SetupBroiler
    Inherits Setup

#Region "Prepare For Display DATAGRID"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        MyBase.PrepareGridForDisplay(dg_display)
        ' Column 1 of the natural-ventilation row becomes a combo box for every version, but
        ' versions other than 1, 2 and 3 get no choices here.
        dg_display.CellPresentation(m_intNaturalVentilationRow, 1) = New System.Windows.Forms.DataGridViewComboBoxCell()

        Select Case MyBase.Table_Version
            Case 1
                ' Each choice's text key is the prefix plus the enum's numeric value, the same
                ' form used when the stored setting is written, so the cell text matches one of
                ' the choices.
                For eData As YES_NO = YES_NO.NO To YES_NO.YES
                    dg_display.ComboCellList(m_intNaturalVentilationRow, 1) = Language("PP_Yes_No" & CByte(eData))

                Next eData
            Case 2, 3

                Select Case MyBase.PlatinumType

                    ' These eight types get yes/no choices; every other type gets the NaturalVent
                    ' range NORMAL to STATIC.
                    Case ControllerType.ANREX_12_6, ControllerType.ANREX_12_Cap, ControllerType.ANREX_Rotem15, ControllerType.RTP_Laying_Cap, ControllerType.RTP_Laying_Line_6, ControllerType.ANREX_12_Cap_XL, ControllerType.RTP_Laying_Cap_XLcap, ControllerType.ANREX_12_Cap_XLcap
                        For eData As YES_NO = YES_NO.NO To YES_NO.YES
                            dg_display.ComboCellList(m_intNaturalVentilationRow, 1) = Language("PP_Yes_No" & CByte(eData))

                        Next eData


                    Case Else

                        For eData As NaturalVent = NaturalVent.NORMAL To NaturalVent.STATIC
                            dg_display.ComboCellList(m_intNaturalVentilationRow, 1) = Language("PP_NaturalVentCombo" & CByte(eData))

                        Next eData


                End Select
        End Select

        Return True
    End Function
#End Region


#Region "DATA Table"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ' The base fills the rest of the table first; this override writes only the
        ' natural-ventilation cell.
        MyBase.ConvertDataFromStructureToDataTable(dg_table)

        Select Case MyBase.Table_Version
            Case 1
                ' For example, a stored setting of 1 becomes the key "PP_Yes_No1".
                dg_table.AddData(Language.Item("PP_Yes_No" & CByte(m_objProgramSetup.NaturalVentilation)), m_intNaturalVentilationRow, 1)
            Case 2, 3
                ' These four types get no value in the row. ANREX_12_6, ANREX_12_Cap_XLcap,
                ' ANREX_Rotem15 and RTP_Laying_Cap get yes/no text, and all other types get NaturalVent text.
                If MyBase.PlatinumType = ControllerType.RTP_Laying_Line_6 Or MyBase.PlatinumType = ControllerType.RTP_Laying_Cap_XLcap Or MyBase.PlatinumType = ControllerType.ANREX_12_Cap Or MyBase.PlatinumType = ControllerType.ANREX_12_Cap_XL Then
                    Exit Select
                ElseIf MyBase.PlatinumType = ControllerType.ANREX_12_6 Or MyBase.PlatinumType = ControllerType.ANREX_12_Cap_XLcap Or MyBase.PlatinumType = ControllerType.ANREX_Rotem15 Or MyBase.PlatinumType = ControllerType.RTP_Laying_Cap Then

                    dg_table.AddData(Language.Item("PP_Yes_No" & CByte(m_objProgramSetup.NaturalVentilation)), m_intNaturalVentilationRow, 1)
                Else
                    dg_table.AddData(Language.Item("PP_NaturalVentCombo" & CByte(m_objProgramSetup.NaturalVentilation)), m_intNaturalVentilationRow, 1)

                End If
        End Select

        ' Called after the natural-ventilation cell is written, so the help data sees its final
        ' text.
        UpdateHelpArray(dg_table)

    End Sub
#End Region


End Class

Public Class SetupLayers
    Inherits Setup

    ''' <summary>
    ''' Runs after the base constructor, so these row numbers replace the base values.
    ''' </summary>
    Public Sub New()
        m_strListParamLanguage.Remove("PP_Instl_Setup9")
        m_intTunnelRow = 8
        m_intHistoryResolutionRow = 9

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        MyBase.SetRowsAndColsNum()
        Select Case MyBase.Table_Version
            Case 1
                ' Version 1 tables have one row fewer than the base count.
                m_intTableTotalRows -= 1

        End Select

    End Sub


End Class
