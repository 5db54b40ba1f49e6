' Declares a fan-speed settings structure whose min and max arrays stay Nothing until initialize
' gives each five elements, and a history table that only sets its command ID.
Imports SolnoLio

Public Structure SM_VAR_FAN_BY_SPEED
    Public Sub initialize()
        ReDim min(4)
        ReDim max(4)
    End Sub

    Public Diff As Single
    Public Band_Width As Single
    Public MV_Off As Single
    Public Volt_Min As Single
    Public Volt_Max As Single
    Public min() As Short
    Public max() As Short
    Public MV_FromDay As Short

End Structure

Public Class HistoryIndexes
    Inherits HistoryPropertyBaseTable
    Public Sub New()
        m_intTableCommandID = clsHistoryIndexesCommandID
    End Sub

End Class
