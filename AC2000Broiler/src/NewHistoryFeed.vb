' Builds the feed-history tables on top of the water-history logic, storing daily values under the
' "Feed" table name with a FeedDaily column and command ID &H3D. Each constructor runs after its
' base constructor, then replaces the table name, column list, record size and command ID before
' rebuilding the DB table.
Imports DalnoMex
Public Class NewHistoryFeed
   Inherits NewHistoryWater

#Region "Structures"
#End Region

#Region "DEFINITION"

   '----------------------------------------------------------------------
   Public Sub New()
      _ShowColumnsHeader = True

      ' Four bytes per record matches the Single that the inherited CopyData reads for any table
      ' not named "Water".
      struct_size = 4
      m_strTableName = "Feed"
      ' The base constructor has already filled this list with the water column names, so clearing
      ' it keeps them out of the Feed table.
      m_strListDBTableColumnsNames.Clear()
      m_strListDBTableColumnsNames.AddRange(New String() {"GrowthDay", _
                                                          "RecordIndex", _
                                                          "FeedDaily", _
                                                          "Accumulated", _
                                                          "DiffPercent"})

      CreateHistoryDBTable()

      select_last_row = True
      m_intRecordSize = struct_size

      m_intTableCommandID = &H3D


   End Sub

#End Region

End Class

Public Class NewHistoryFeed_Ver8_13
   Inherits NewHistoryWaterFeed


#Region "DEFINITION"

   '----------------------------------------------------------------------
   Public Sub New()
      _ShowColumnsHeader = True

      struct_size = 6
      m_strTableName = "Feed"
      m_strListDBTableColumnsNames.Clear()
      m_strListDBTableColumnsNames.AddRange(New String() {"GrowthDay", _
                                                          "RecordIndex", _
                                                          "FeedDaily", _
                                                          "Accumulated", _
                                                          "DiffPercent"})

      CreateHistoryDBTable()

      select_last_row = True
      m_intRecordSize = struct_size

      m_intTableCommandID = &H3D


   End Sub

#End Region

End Class
