Imports System.IO
Imports System.Xml.Serialization
Imports DalnoMex
Imports DalnoMex.Utilities

#Region "public structures"


''' <summary>
''' Settings tree: a site holds controllers, a controller holds tables and a table holds series.
''' </summary>
Public Structure Site_Settings
    Public site_name As String ' site name , such as Tel Aviv Site.
    Public Controllers() As Controller_Settings
    Public Sub initialize()
        ' ReDim with bound 0 gives exactly one element, which is then initialised.
        ReDim Me.Controllers(0)
        Controllers(0).initialize()
    End Sub
End Structure

Public Structure Controller_Settings
    Public Controller_ID As Integer
    Public Controller_tables_settings() As Table_Properties
    Public Sub initialize()
        ' -1 until a real controller ID is assigned.
        Controller_ID = -1
        ' One table slot, initialised to an undefined table type.
        ReDim Controller_tables_settings(0)
        Controller_tables_settings(0).initialize()
    End Sub
End Structure

Public Structure Tables_Settings
    Public table() As Table_Properties
    Public Sub initialize()
        ReDim table(0)
        table(0).initialize()
    End Sub
End Structure

Public Structure Table_Properties
    Public series_set() As Series_Properties
    Public show_point_labels As Boolean ' show graph point labels
    Public series_width As Integer 'series graph width
    Public marker_style As Dundas.Charting.WinControl.MarkerStyle  ' series marker style
    Public chart_back_color As Integer ' chart  back  color
    Public chart_color As Integer ' chart color
    Public show_legend As Boolean ' show series legened
    Public legend_position As Dundas.Charting.WinControl.LegendDocking ' series legend position
    Public show_header As Boolean 'show series header
    Public wall_width As Integer 'chart wall width
    Public enable_3d_mode As Boolean 'enable 3d mode chart
    Public enable_2D_zoom As Boolean 'enable to  2D zoom chart

    Public graph_type As Integer  ' graph type chart
    Public rotate_x As Integer 'rotate_x value 3d mode
    Public rotate_y As Integer ' rotate y value 3d mode
    Public form_set As form_settings 'form settings x y values , and height width and form state
    Public table_type As DalnoMex.table_index
    Public axis_X_view_size As Integer 'axis X view size , how many values on X axis will be displayed.
    Public axis_X_start_point As Double ' first X displayed value on axis.
    Public axis_Y_start_point As Double ' first Y displayed value on axis.

    Public axis_X_end_point As Double ' last X displayed value on axis.
    Public axis_Y_end_point As Double ' last Y displayed value on axis.


    Public axis_Y_view_size As Integer ' axis Y view size, how many values on Y axis will be displayed.
    Public Sub initialize()
        ' Bounds are inclusive, so this makes 61 series, indexes 0 to 60, all with default
        ' values.
        ReDim Me.series_set(60) ' add series number
        Me.table_type = table_index.table_undef

    End Sub

End Structure

Public Structure Series_Properties
    Public enable_series As Boolean ' series shown
    Public series_color As Integer ' series color, as ARGB
End Structure

Public Structure form_settings
    Public form_location As Point ' chart window position
    Public form_size As Size ' chart window size
    Public form_state As FormWindowState ' normal, minimized or maximized
End Structure

#End Region ' public structures

Class cXml

    ''' <summary>
    ''' Errors never reach the caller, they are only logged; an existing file is overwritten.
    ''' </summary>
    Public Shared Sub SerializeObjectToXMLFile(ByVal ObjType As Type, ByVal obj As Object, ByVal file_name As String)
        Try
            ' ObjType must match obj, and the serialized types need public fields, as in the
            ' structures above.
            Dim Serializer As New XmlSerializer(ObjType)
            Using writer As New System.IO.StreamWriter(file_name)
                Serializer.Serialize(writer, obj)
                writer.Close()
            End Using
        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("cXML", "SerializeObjectToXMLFile", 0, 0, ex.ToString, 0, False, "")
        End Try

    End Sub
    ''' <summary>
    ''' Errors never reach the caller; obj is replaced only on success, so check it afterwards.
    ''' </summary>
    Public Shared Sub DeserializeXMLFileToObject(ByVal ObjType As Type, ByRef obj As Object, ByVal file_name As String)

        Try
            Dim Serializer As New XmlSerializer(ObjType)
            ' FileMode.Open throws if the file is missing, so obj keeps its old value and the
            ' error is only logged.
            Using fs As New FileStream(file_name, FileMode.Open, FileAccess.Read)
                obj = Serializer.Deserialize(fs)
                fs.Close()
            End Using
        Catch ex As Exception
            Utilities.WriteErrorToFile("cXML", "DeserializeXMLFileToObject", 0, 0, ex.ToString, 0, False, "")
        End Try

    End Sub

End Class

Class DefaultSettings


    ''' <summary>
    ''' Resets every table to the default chart look, with markers and point labels on.
    ''' </summary>
    Friend Shared Sub DefaultAllTablesSettings(ByRef tables_settings As Tables_Settings)

        Dim j As Integer
        ' The array index j doubles as the table type in the checks below, so table(j) must
        ' sit at the position of its table_index value.
        For j = 0 To tables_settings.table.Length - 1

            Dim condition As Boolean

            ' legend position
            condition = (j = table_index.table_int_safe_chart) OrElse (j = table_index.table_int_device_chart) OrElse (j = table_index.table_output_chart) OrElse (j = table_index.table_input_chart)

            ' These four chart types put the legend at the bottom and hide the header; all
            ' others put it on the right with a header.
            If (condition) Then
                tables_settings.table(j).legend_position = Dundas.Charting.WinControl.LegendDocking.Bottom
                tables_settings.table(j).show_header = False
            Else
                tables_settings.table(j).legend_position = Dundas.Charting.WinControl.LegendDocking.Right
                tables_settings.table(j).show_header = True
            End If

            ' 3d
            tables_settings.table(j).enable_3d_mode = False

            ' 2D zoom
            tables_settings.table(j).enable_2D_zoom = True

            ' back_color
            tables_settings.table(j).chart_back_color = Color.FromArgb(255, 0, 128, 192).ToArgb

            ' wall_color
            tables_settings.table(j).chart_color = Color.FromArgb(255, 0, 255, 255).ToArgb

            ' legend
            tables_settings.table(j).show_legend = True

            ' wall width
            tables_settings.table(j).wall_width = 5

            ' graph type
            tables_settings.table(j).graph_type = 0 ' 3d graph type

            ' 3d rotate angle_x
            tables_settings.table(j).rotate_x = 30

            ' 3d rotate angle_y
            tables_settings.table(j).rotate_y = 30

            tables_settings.table(j).show_point_labels = True
            tables_settings.table(j).series_width = 30
            ' marker style
            tables_settings.table(j).marker_style = Dundas.Charting.WinControl.MarkerStyle.Circle


            ' form properties 

            tables_settings.table(j).form_set.form_size.Height = Screen.PrimaryScreen.WorkingArea.Height
            tables_settings.table(j).form_set.form_size.Width = Screen.PrimaryScreen.WorkingArea.Width
            tables_settings.table(j).form_set.form_location.X = 0
            tables_settings.table(j).form_set.form_location.Y = 0
            tables_settings.table(j).form_set.form_state = FormWindowState.Normal


            Dim series_color_array() As System.Drawing.Color = {System.Drawing.Color.Red, System.Drawing.Color.Green, Drawing.Color.Blue, Color.Black, Color.Pink}
            Dim i As Integer
            Dim color_index As Integer = 0 ' index for series_color

            For i = 0 To tables_settings.table(j).series_set.Length - 1
                tables_settings.table(j).series_set(i).enable_series = True
                tables_settings.table(j).series_set(i).series_color = series_color_array(color_index).ToArgb()

                ' Cycles through the five colours: indexes 0 to 3 step up, index 4 (Pink)
                ' resets to 0, so series 0 is Red, 4 is Pink and 5 is Red again.
                If color_index Mod 4 = 0 And color_index > 0 Then ' more then 4 times, start from first color
                    color_index = 0
                Else
                    color_index += 1 ' for next series, next color
                End If

            Next

        Next

    End Sub

    ''' <summary>
    ''' Resets one table to defaults for the given type, with markers and point labels off;
    ''' controller_id is not used here.
    ''' </summary>
    Friend Shared Sub DefaultAllTablesSettings(ByRef table_properties As Table_Properties, ByVal controller_id As Integer, table_type As table_index)
        table_properties.table_type = table_type

        Dim condition As Boolean

        ' legend position
        condition = (table_type = table_index.table_int_safe_chart) OrElse (table_type = table_index.table_int_device_chart) OrElse (table_type = table_index.table_output_chart) OrElse (table_type = table_index.table_input_chart)

        If (condition) Then
            table_properties.legend_position = Dundas.Charting.WinControl.LegendDocking.Bottom
            table_properties.show_header = False
        Else
            table_properties.legend_position = Dundas.Charting.WinControl.LegendDocking.Right
            table_properties.show_header = True
        End If

        ' 3d
        table_properties.enable_3d_mode = False

        ' 2D zoom
        table_properties.enable_2D_zoom = True

        ' back_color
        table_properties.chart_back_color = Color.FromArgb(255, 0, 128, 192).ToArgb

        ' wall_color
        table_properties.chart_color = Color.FromArgb(255, 0, 255, 255).ToArgb

        ' legend
        table_properties.show_legend = True

        ' wall width
        table_properties.wall_width = 5

        ' graph type
        table_properties.graph_type = 0 ' 3d graph type

        ' 3d rotate angle_x
        table_properties.rotate_x = 30

        ' 3d rotate angle_y
        table_properties.rotate_y = 30

        table_properties.show_point_labels = False ' do not draw point labels
        table_properties.series_width = 30
        ' marker style
        table_properties.marker_style = Dundas.Charting.WinControl.MarkerStyle.None


        ' form properties 

        table_properties.form_set.form_size.Height = Screen.PrimaryScreen.WorkingArea.Height
        table_properties.form_set.form_size.Width = Screen.PrimaryScreen.WorkingArea.Width
        table_properties.form_set.form_location.X = 0
        table_properties.form_set.form_location.Y = 0
        table_properties.form_set.form_state = FormWindowState.Normal
        ' Only this overload sets the axis sizes and points; all four points start at -1.
        table_properties.axis_X_view_size = 24
        table_properties.axis_Y_view_size = 7
        table_properties.axis_X_start_point = -1
        table_properties.axis_Y_start_point = -1
        table_properties.axis_X_end_point = -1
        table_properties.axis_Y_end_point = -1


        Dim series_color_array() As System.Drawing.Color = {System.Drawing.Color.Red, System.Drawing.Color.Green, Drawing.Color.Blue, Color.Black, Color.Pink}
        Dim i As Integer
        Dim color_index As Integer = 0 ' index for series_color

        For i = 0 To table_properties.series_set.Length - 1
            table_properties.series_set(i).enable_series = True
            table_properties.series_set(i).series_color = series_color_array(color_index).ToArgb()

            ' Same five-colour cycle as the other overload: series 0 Red, 4 Pink, 5 Red, 60
            ' Red.
            If color_index Mod 4 = 0 And color_index > 0 Then ' more then 4 times, start from first color
                color_index = 0
            Else
                color_index += 1 ' for next series, next color
            End If

        Next

    End Sub
End Class
