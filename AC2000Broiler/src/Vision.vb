' Holds a snapshot of output states received under command 73: fan, curtain and heater bytes,
' circulation, silo inventory, light, speed and five padding bytes. InitializeTable sizes the
' arrays from the table version through initilaize. CopyData walks them in that order, so the
' array lengths decide where every later field sits in the buffer. For that reason InitializeTable
' has to run before CopyData.
Imports System.Resources
Imports DalnoMex
Imports SolnoLio

Public Class Vision
    Inherits cEmptyTable


    ''' <summary>
    ''' The arrays are Nothing until initilaize runs; light_level is never converted.
    ''' </summary>
    Public Structure Vision_Struct
        Dim fans() As Byte '///3[0..2]
        Dim curtains() As Byte '///1[0..0]
        Dim heaters() As Byte '///1[0..0]
        Dim circulation As Byte '///1[0..0]
        Dim silo_inventory As Single '///2[0..0]
        Dim light_level As Byte '//unused
        Dim light As Byte '///1[0..0]
        Dim speed As Byte '///1[0..0]
        Dim dummy() As Byte '///5[0..4]

        Public Sub initilaize(ByVal TableVersion As TableVersion)

            ' Defaults are 6 heaters and 8 fans; first cuts the heaters to 3, third raises them to
            ' 12, and every other version keeps 6.
            Dim NumHeaters As Integer = 6
            Dim NumFans As Integer = 8

            Select Case TableVersion
                Case DalnoMex.TableVersion.first
                    NumHeaters = 3
                Case DalnoMex.TableVersion.third
                    NumHeaters = 12
            End Select

            ' ReDim takes upper bounds, so this makes 8 fans, 5 curtains and 5 dummy bytes.
            ReDim fans(NumFans - 1)
            ReDim curtains(4)
            ReDim heaters(NumHeaters - 1)
            ReDim dummy(4)

        End Sub

    End Structure


    Dim VisionStruct As Vision_Struct

    Public Sub New()

        m_intTableCommandID = 73


    End Sub

    ''' <summary>
    ''' Returning the structure copies it, but its arrays are shared, so a caller that changes
    ''' fans(0) changes this table's data.
    ''' </summary>
    Public ReadOnly Property VisionStructer As Vision_Struct
        Get
            Return VisionStruct
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        VisionStruct.initilaize(MyBase.Table_Version)


    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Every version uses the same conversion; only the heater count set at initialization
        ' changes the layout.
        CopyDataVer3(data_direction)

    End Sub

    Private Sub CopyDataVer3(ByVal data_direction As DataDirection)

        '    protected : 
        '       fans  N byte nfans,0..7    ;///(0=off,100=open)
        '       curtains    byte 2           ;///(0=off,1=open,2=close)
        '       heaters   N byte nheaters,0..5 ;///(0=cool all times,1=heat all times,100=Automatic,101 Cooling,102 dbl lim)
        '       circulation  byte 1        ;///(0=off,100=open)
        '       silo_inventory float 2        ;///(0=invalid)
        '       light  byte 1           ;//0=off, 100=on 
        '       speed   byte 1           ;///(101..200)+1000*(0=off ; 100=on) 
        '       dummy byte 5    ;

        Dim i As Integer
        Dim index As Integer = 1

        ' Any exception, such as arrays not yet sized, ends the conversion at that field and is
        ' discarded. Earlier fields stay converted and later ones stay as they were.
        Try

            '       fans  N byte nfans,0..7    ;///(0=off,100=open)
            For i = 0 To VisionStruct.fans.Length - 1
                ElementConverter(conv_buf, VisionStruct.fans(i), data_direction, index, MyBase.IsBigEndian)
            Next
            '       curtains    byte 2           ;///(0=off,1=open,2=close)
            For i = 0 To VisionStruct.curtains.Length - 1
                ElementConverter(conv_buf, VisionStruct.curtains(i), data_direction, index, MyBase.IsBigEndian)
            Next
            '       heaters   N byte nheaters,0..5 ;///(0=cool all times,1=heat all times,100=Automatic,101 Cooling,102 dbl lim)
            For i = 0 To VisionStruct.heaters.Length - 1
                ' The heater count shifts everything after it: with 6 heaters, 8 + 5 + 6 + 1 = 20
                ' bytes from position 1 come before silo_inventory, and with 12 heaters it is 26.
                ElementConverter(conv_buf, VisionStruct.heaters(i), data_direction, index, MyBase.IsBigEndian)
            Next
            '       circulation  byte 1        ;///(0=off,100=open)
            ElementConverter(conv_buf, VisionStruct.circulation, data_direction, index, MyBase.IsBigEndian)

            '       silo_inventory float 2        ;///(0=invalid)
            ElementConverter(conv_buf, VisionStruct.silo_inventory, data_direction, index, MyBase.IsBigEndian)

            '       light  byte 1           ;//0=off, 100=on 
            ElementConverter(conv_buf, VisionStruct.light, data_direction, index, MyBase.IsBigEndian)

            '       speed   byte 1           ;///(101..200)+1000*(0=off ; 100=on) 
            ElementConverter(conv_buf, VisionStruct.speed, data_direction, index, MyBase.IsBigEndian)
            '       dummy byte 5    ;
            For i = 0 To 4
                ' The padding is always five bytes, matching dummy's fixed length.
                ElementConverter(conv_buf, VisionStruct.dummy(i), data_direction, index, MyBase.IsBigEndian)
            Next

        Catch ex As Exception

        End Try

    End Sub


End Class
