' Converts the light readings between conv_buf and m_structHK for the inherited light table, and
' sets its grid to 4 by 4. CopyData handles both directions with one field order, so a single
' layout serves reading and writing.
Imports DalnoMex
Imports DalnoMex.DataDirection
Imports DalnoMex.TableVersion
Public Class HK_Light
  Inherits Controller_403_Tables.HK_Light
  Public Sub New()
    MyBase.New()


  End Sub
#Region "IO"
  Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

    Dim offset As New Integer
    ' Offset starts at 1, as in the history table's CopyData routines. The one offset variable is
    ' handed to every call, so all fields follow each other in this fixed order.
    offset = 1
    Utilities.ElementConverterA(conv_buf, m_structHK.SignalLight, data_direction, offset)
    Utilities.ElementConverterA(conv_buf, m_structHK.LightSpike, data_direction, offset)
    Utilities.ElementConverterA(conv_buf, m_structHK.NaturalLight, data_direction, offset)
    ' Each array is walked over indices 0 to 3, so relays, then targets, then currents take
    ' consecutive slots. Changing a bound here shifts every later field.
    For i As Integer = 0 To 3
      Utilities.ElementConverterA(conv_buf, m_structHK.LightRelay(i), data_direction, offset)
    Next

    For i As Integer = 0 To 3
      Utilities.ElementConverterA(conv_buf, m_structHK.LightTarget(i), data_direction, offset)
    Next

    For i As Integer = 0 To 3
      Utilities.ElementConverterA(conv_buf, m_structHK.LightCurrent(i), data_direction, offset)
    Next
  End Sub
#End Region
  ''' <summary>
  ''' Four columns match the four elements of each light array.
  ''' </summary>
  Public Overrides Sub SetRowsAndColsNum()
      m_intTableTotalColumns = 4
      m_intTableTotalRows = 4

  End Sub
End Class
