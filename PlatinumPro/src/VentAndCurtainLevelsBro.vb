' Builds the vent and curtain level table for a column layout with no zone-inlet columns.
' InitializeTable runs first and fixes the column count, the record size and how many records to
' read. CopyDataForReceive then decodes that many 34-byte records from conv_buf into
' m_listStructVentAndCurtain and calls SetDevicesColumnIndex, which files them by grid column in
' m_SortedstructVentAndCurtain. Columns run level, curtains, attics, inlet, then tunnels, where
' the base class puts zone inlets first and curtains last. Display, transmit and editing are
' inherited.
Imports DalnoMex

Public Class VentAndCurtainLevelsBro
    Inherits VentAndCurtainLevelsLayer


    ''' <summary>
    ''' The base InitializeTable runs first, so every counter it sets, including the zone-inlet
    ''' count, keeps its value. This override resets only the column total and rebuilds it from
    ''' curtains, attics, the single inlet column and tunnels. For example, 2 curtains, 1 attic, the
    ''' inlet and 2 tunnels give 7 columns, 7 × 34 = 238 bytes, and 6 records to read.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTableTotalColumns = 1 ' for the level column
        m_intRecordSize = 34  '30 + 4    ' Lengthe in Bytes

        If m_objProgramSetup.MinimumVentilation = YES_NO.YES Then
            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("InletOpen", TypeOfIO.RELAY) Then
                ' However many inlet relays are connected, they share one column.
                m_intNumberOfVent = 1
                m_intTableTotalColumns += m_intNumberOfVent
            End If
            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("AtticOpen", TypeOfIO.RELAY) Then
                m_intNumberOfAttic = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("AtticOpen", TypeOfIO.RELAY)
                m_intTableTotalColumns += m_intNumberOfAttic
            End If
        End If

        If m_objProgramSetup.TunnelVentilation = YES_NO.YES _
        Or m_objProgramSetup.SideVentSelection = SIDE_VENT.TUNNEL Then

            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelOpen", TypeOfIO.RELAY) Then
                m_intNumberOfTunnel = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelOpen", TypeOfIO.RELAY)
                m_intTableTotalColumns += m_intNumberOfTunnel
            End If
        End If

        If m_objProgramSetup.NaturalVentilation = YES_NO.YES Or
        m_objProgramSetup.NaturalVentilation = YES_NO.YES Or
        m_objProgramSetup.NaturalVentilation = YES_NO.AUTO Then
            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("CurtainOpen", TypeOfIO.RELAY) Then
                m_intNumberOfCurtains = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.RELAY)
                m_intTableTotalColumns += m_intNumberOfCurtains
            End If
        End If


        m_intTotalTableDataSize = (m_intTableTotalColumns * m_intRecordSize)
        m_intTotalDevicesForRead = m_intTableTotalColumns - 1
    End Sub

    ''' <summary>
    ''' Starts at offset 1 of conv_buf and passes one running offset to every read. Each record is a
    ''' device ID followed by its 30 level bytes in level order. The first curtain and tunnel device
    ''' numbers seen are kept, while the field is still 0, so that SetDevicesColumnIndex can tell
    ''' where each group's run starts.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()

        Try
            Dim IndexInConvBuf As Integer = DEVICES_START_COLUMN
            Dim VentStructureIndex As Integer
            Dim ID As UInt32
            Dim level As Byte
            Dim DeviceGroup As String = ""
            Dim NewVentStruct As VentAndCurtain

            For VentStructureIndex = 0 To m_intTotalDevicesForRead - 1
                NewVentStruct = New VentAndCurtain(30)
                Utilities.ElementConverterA(conv_buf, ID, DataDirection.FromBufferToVariable, IndexInConvBuf)
                NewVentStruct.VentType = ID

                If NewVentStruct.VentType <> Utilities.NOT_CONNECTED_IO Then
                    DeviceGroup = m_objDevicesGroupsManager.GroupKeyName(NewVentStruct.VentType)
                End If

                Select Case DeviceGroup
                    Case "CurtainOpen"
                        If m_intFirstCurtainDeviceNumber = 0 Then
                            m_intFirstCurtainDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(NewVentStruct.VentType)
                        End If
                    Case "TunnelOpen"
                        If m_intFirstTunnelDeviceNumber = 0 Then
                            m_intFirstTunnelDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(NewVentStruct.VentType)
                        End If
                End Select

                For LevelIndex As Byte = 1 To 30
                    Utilities.ElementConverterA(conv_buf, level, DataDirection.FromBufferToVariable, IndexInConvBuf)
                    NewVentStruct.listTargetPosition.Add(level)
                Next

                If NewVentStruct.VentType <> Utilities.NOT_CONNECTED_IO Then
                    GetGridColumnHeaderString(NewVentStruct.VentType, NewVentStruct.DeviceColumnHeader)
                Else   ' average column
                    NewVentStruct.DeviceColumnHeader = "Inlet Avg."
                End If
                m_listStructVentAndCurtain.Add(NewVentStruct)
            Next

            ' set the column's index based on the devices group
            SetDevicesColumnIndex()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Curtains take columns 1 to the curtain count, then come attics, then the single inlet
    ''' column, then tunnels. AddingToIndex is one running offset shared by curtains and tunnels,
    ''' and it restarts at 0 when a group's first device number comes up. For example, with 2
    ''' curtains, 1 attic, the inlet and 2 tunnels: curtains go to 1 and 2, the attic to 3, the
    ''' inlet to 4, and the tunnels to 5 and 6.
    ''' </summary>
    Protected Overrides Sub SetDevicesColumnIndex()
        Dim column_index As Byte = 1
        Dim AddingToIndex As Byte
        Dim AtticAddingToIndex As Byte = 0
        Dim DeviceGroupKeyName As String = ""

        For Each VentStructure As VentAndCurtain In m_listStructVentAndCurtain
            If VentStructure.VentType = Utilities.NOT_CONNECTED_IO Then
                ' A NOT_CONNECTED_IO record takes the column just after the curtains and attics.
                column_index = 1 + m_intNumberOfCurtains + m_intNumberOfAttic
                DeviceGroupKeyName = ""
            Else
                DeviceGroupKeyName = m_objDevicesGroupsManager.GroupKeyName(VentStructure.VentType)
            End If
            Select Case DeviceGroupKeyName
                Case "CurtainOpen"
                    If m_objDevicesGroupsManager.DeviceNumber(VentStructure.VentType) = m_intFirstCurtainDeviceNumber Then
                        AddingToIndex = 0
                    End If
                    column_index = 1 + AddingToIndex
                    AddingToIndex += 1


                Case "AtticOpen"
                    column_index = 1 + m_intNumberOfCurtains + AtticAddingToIndex
                    AtticAddingToIndex += 1
                Case "InletOpen"
                    column_index = 1 + m_intNumberOfCurtains + m_intNumberOfAttic

                Case "TunnelOpen"
                    If m_objDevicesGroupsManager.DeviceNumber(VentStructure.VentType) = m_intFirstTunnelDeviceNumber Then
                        AddingToIndex = 0
                    End If
                    column_index = m_intNumberOfCurtains + m_intNumberOfAttic + m_intNumberOfVent + 1 + AddingToIndex
                    AddingToIndex += 1
            End Select
            VentStructure.DeviceColumnIndex = column_index
            m_SortedstructVentAndCurtain.Add(column_index, VentStructure)
        Next
    End Sub

End Class
