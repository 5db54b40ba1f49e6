''' <summary>
''' Holds mixing and filling settings: single limits and times, plus per-device arrays that the
''' constructor sizes from the device count.
''' </summary>
Public Class MixingFilling
    Public MaxPortionWeight As Single
    Public StopBand As Single
    Public InterHopperAugerFeedRate() As Single    ' 0 based
    Public FeedTare As Int16
    Public TimeFirstLineHopper() As Int16          ' 0 based
    Public TimeLastLineHopper() As Int16           ' 0 based
    Public FeedGap() As Int16                      ' 0 based
    Public NotEmptyTime As Int16
    Public ValveCloseTime As Byte
    Public MaxAugerTime As Byte
    Public Optimizer As Byte

    Public Sub New(ByVal TotalDevice As Short)
        ' An upper bound of TotalDevice gives TotalDevice+1 slots, so 4 gives indices 0 to 4.
        ReDim InterHopperAugerFeedRate(TotalDevice)
        ReDim TimeFirstLineHopper(TotalDevice)
        ReDim TimeLastLineHopper(TotalDevice)
        ReDim FeedGap(TotalDevice)
    End Sub
End Class
