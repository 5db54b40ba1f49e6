' Moves the light dimmer device IDs between this table, sent as table command 237, and the
' controller buffer. CopyData fixes the ID count from the memory version, then passes each ID in
' turn to the converter, with a tmp_data value that starts at 1 on every call. Reads rebuild the
' list and writes take from it.
Imports DalnoMex

Public Class LightDimmerComm
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds 10 or 4, as set at the start of each CopyData call, and bounds its loop.
    ''' </summary>
    Private L_DIMMER_COMM As Byte


    Private m_listIntLightDimmerID As New List(Of Integer)

    Public Sub New()
        m_intTableCommandID = 237
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Get and Set hand over the list object itself, so a caller's list is the one that reads fill
    ''' and writes take from.
    ''' </summary>
    Public Property LightDimmers As List(Of Integer)
        Get
            Return m_listIntLightDimmerID
        End Get
        Set(value As List(Of Integer))
            m_listIntLightDimmerID = value
        End Set
    End Property
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Memory versions above 21 carry 10 dimmer IDs, others 4. Writing needs at least that many
        ' list entries.
        If m_intMemoryVersion > 21 Then
            L_DIMMER_COMM = 10

        Else
            L_DIMMER_COMM = 4

        End If
        Dim tmp_data As Integer = 1
        Dim deviceID As Integer

        If data_direction = DataDirection.ReadFromControllerBuffer Then
            m_listIntLightDimmerID.Clear()
        End If

        For i As Byte = 0 To L_DIMMER_COMM - 1
            If data_direction = DataDirection.WriteToControllerBuffer Then
                deviceID = m_listIntLightDimmerID(i)
            End If
            Utilities.ElementConverterA(conv_buf, deviceID, data_direction, tmp_data)
            ' Reads append to the list cleared above, so index i matches channel i.
            If data_direction = DataDirection.ReadFromControllerBuffer Then
                m_listIntLightDimmerID.Add(deviceID)
            End If
        Next
    End Sub


End Class
