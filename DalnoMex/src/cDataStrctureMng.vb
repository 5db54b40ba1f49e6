' Flattens an object's public fields, found by reflection, into nested VB Collections of paramData
' records, then copies chosen record fields into grid cells or DataTable rows.
' DataStructure_Container is filled either by construction or by calling BuildDataStructure with
' the object's type name as the path. The caption, format and type lookups must be set before that
' build, because their results are copied into each record. Fill_Object and FillDataTable fetch a
' stored entry through DataStructure_GetStructure and write one row per record, advancing the
' caller's row counter. GetParam and the SetParam family walk dotted paths through the same
' Collections; because paramData is a structure, every change replaces the stored record.
Imports System.Reflection

Public Class cDataStrctureMng

    ''' <summary>
    ''' Top-level store, filled only while BuildDataStructure runs on the root object. Root
    ''' primitive fields and array fields are keyed by field name; nested objects are keyed by their
    ''' type name.
    ''' </summary>
    Dim DataStructure_Container As New Collection
    ''' <summary>
    ''' Set by the Catch blocks of BuildDataStructure and UpdateDataStructure. Nothing in the class
    ''' resets it, so it stays True after the first failure.
    ''' </summary>
    Dim error_accur As Boolean = False
    Dim error_message As String = ""
    Dim params_caption As Collection ' caption key ( paramater name ~  column index )
    Dim params_format As Collection ' format key  ( paramater name ~  format)
    Dim params_types As Collection ' type key  ( paramater name ~  type)

    Dim CellsFormat() As String = {"{0}", "{0.0}", "{0.00}", "{00:00}"}

    ''' <summary>
    ''' Holds the current record's name for is_value_exist. The predicate passed to List.Exists
    ''' receives only the list item, so the value to compare against has to come from this field.
    ''' </summary>
    Dim value_to_search As Object

    ''' <summary>
    ''' Leaves the container empty until BuildDataStructure is called with a path equal to the
    ''' object's type name.
    ''' </summary>
    Sub New()


    End Sub

    ''' <summary>
    ''' Passing the type name as the path marks this as the root call, so BuildDataStructure stores
    ''' top-level entries in DataStructure_Container. Its returned Collection stays empty and is
    ''' dropped.
    ''' </summary>
    Sub New(ByVal Base_Data_Structure As Object)
        BuildDataStructure(Base_Data_Structure, Base_Data_Structure.GetType.Name)


    End Sub

    ''' <summary>
    ''' The caption lookup is assigned before the build because GetCaption is consulted while each
    ''' record is created. An argument that is not a Collection raises on this assignment.
    ''' </summary>
    Sub New(ByVal Base_Data_Structure As Object, ByVal params_Desc As Object)
        params_caption = params_Desc
        BuildDataStructure(Base_Data_Structure, Base_Data_Structure.GetType.Name)


    End Sub

    ''' <summary>
    ''' Caption and format lookups must both be in place before BuildDataStructure runs, since their
    ''' results are copied into records and also decide how nested numeric values are formatted.
    ''' </summary>
    Sub New(ByVal Base_Data_Structure As Object, ByVal params_Desc As Object, ByVal paramsFormat As Object)
        params_caption = params_Desc
        params_format = paramsFormat
        BuildDataStructure(Base_Data_Structure, Base_Data_Structure.GetType.Name)


    End Sub

    ''' <summary>
    ''' The type lookup also has to precede the build: GetParamType decides which nested fields have
    ''' their val turned into a formatted string.
    ''' </summary>
    Sub New(ByVal Base_Data_Structure As Object, ByVal params_Desc As Object, ByVal paramsFormat As Object, ByVal param_type As Object)
        params_caption = params_Desc
        params_format = paramsFormat
        params_types = param_type
        BuildDataStructure(Base_Data_Structure, Base_Data_Structure.GetType.Name)


    End Sub

    ReadOnly Property ErrorAccur() As Boolean
        Get
            Return error_accur
        End Get
    End Property

    ReadOnly Property ErrorMassege() As Boolean
        Get
            Return error_accur
        End Get
    End Property

    ''' <summary>
    ''' Assigning a new Collection here affects only later builds; records already in the container
    ''' keep the caption copied at build time.
    ''' </summary>
    Property Captions() As Collection
        Get
            Return params_caption
        End Get
        Set(ByVal value As Collection)
            params_caption = value
        End Set
    End Property

    ''' <summary>
    ''' Like Captions, a new format Collection changes only records built afterwards.
    ''' </summary>
    Property Formats() As Collection
        Get
            Return params_format
        End Get
        Set(ByVal value As Collection)
            params_format = value
        End Set
    End Property

    ''' <summary>
    ''' GetParamType falls back to PT_Numeric. In the shown code only PT_Numeric changes behaviour,
    ''' by triggering value formatting in BuildDataStructure.
    ''' </summary>
    Private Enum Param_Type
        PT_Combo
        PT_Numeric
        PT_String
        PT_Time
    End Enum

    ''' <summary>
    ''' A value type, so reading a record out of a Collection yields a copy. Changing a stored
    ''' record therefore means removing it and adding a new one under the same key, which is what
    ''' every SetParam does.
    ''' </summary>
    Private Structure paramData
        Dim val As Object
        Dim name As String
        Dim desc As String
        Dim caption As String
        Dim format As String
        Dim MinVal As Object
        Dim MaxVal As Object
        Dim type As Param_Type
        Dim index As Object
    End Structure


    ''' <summary>
    ''' Walks obj's public instance fields. When path equals obj's type name, entries go straight
    ''' into DataStructure_Container; otherwise they go into the returned Collection, which the
    ''' caller nests. Example: root type Cfg with Gain As Integer and Tx As TxData (Freq As Double).
    ''' Gain is stored under "Gain" with desc "Cfg.Gain". Tx recurses with path "Cfg.TxData"; that
    ''' path differs from "TxData", so Freq goes into the returned Collection under "TxData.Freq".
    ''' That Collection is stored under "TxData".
    ''' </summary>
    Public Function BuildDataStructure(ByVal obj As Object, ByVal path As String, Optional ByVal index As Integer = -1) As Object

        Dim objType As Type = obj.GetType()
        Dim funcResult As Collection = Nothing
        Dim res As Object
        Try

            If GetType(Type).IsPrimitive Then
                Dim param_data As New paramData
                funcResult = New Collection
                res = (CType(obj, System.Reflection.FieldInfo)).GetValue(obj)
                param_data.val = res
                param_data.name = objType.Name
                param_data.desc = path + "." + objType.Name
                param_data.caption = GetCaption(param_data.name, index)
                param_data.format = GetFormat(param_data.name)
                param_data.type = GetParamType(param_data.name)
                funcResult.Add(param_data, objType.Name)
                Return funcResult
            End If


            ' Reached for primitive array elements, which arrive boxed from the array branch with
            ' their item index. The record is named after the path minus its first segment; for
            ' example "Cfg.Gains" gives "Gains", and index 2 makes the caption key "Gains_2".
            If objType.IsPrimitive Then
                Dim param_data As New paramData
                funcResult = New Collection
                Dim param_name As String = GetParamNameFromPath(path, 1)
                param_data.val = obj
                param_data.name = param_name
                param_data.desc = path
                param_data.caption = GetCaption(param_data.name, index)
                param_data.format = GetFormat(param_data.name)
                param_data.type = GetParamType(param_data.name)
                funcResult.Add(param_data, param_name)
                Return funcResult
            End If

            ' GetFields() with no flags also counts public static fields, whereas the loop below
            ' reads only public instance fields. A type with only static public fields therefore
            ' passes this check but adds nothing, and an empty Collection is returned.
            If obj.GetType().GetFields().Length > 0 Then

                funcResult = New Collection
                Dim myFields() As Reflection.FieldInfo = objType.GetFields(BindingFlags.Public Or BindingFlags.Instance)
                Dim Field As MemberInfo

                Dim index_para As Integer
                For index_para = 0 To myFields.Length - 1

                    Field = myFields(index_para)

                    ' String and Decimal are not primitive, so fields of those types take the Else
                    ' branch and are recursed into instead of being stored as records.
                    If DirectCast(Field, System.Reflection.FieldInfo).FieldType.IsPrimitive Then

                        ' This test is case-sensitive, so a field named "Dummy" is still stored;
                        ' GetCaption's own check then gives it the caption "---".
                        If Not Field.Name.Contains("dummy") Then


                            Dim param_data As New paramData


                            param_data.val = DirectCast(Field, System.Reflection.FieldInfo).GetValue(obj)
                            param_data.name = objType.Name + "." + Field.Name
                            param_data.desc = path + "." + Field.Name
                            ' The type is looked up with the qualified "Type.Field" key even for
                            ' root fields, while caption and format for root fields use the bare
                            ' field name.
                            param_data.type = GetParamType(param_data.name)
                            ' Root primitive fields keep their raw values. Only the nested branch
                            ' below formats numbers.
                            If path = obj.GetType.Name Then
                                param_data.name = Field.Name
                                param_data.caption = GetCaption(param_data.name, index)
                                param_data.format = GetFormat(param_data.name)
                                DataStructure_Container.Add(param_data, param_data.name)
                            Else
                                param_data.name = objType.Name + "." + Field.Name
                                param_data.format = GetFormat(param_data.name)
                                param_data.caption = GetCaption(param_data.name, index)
                                ' Fields without an entry in the type lookup default to numeric,
                                ' so they are formatted too and val becomes a String. A format
                                ' containing "{" goes to String.Format, e.g. "{0:F2}" on 3.14159
                                ' gives "3.14". Any other format goes to VB Format, e.g. "0.00"
                                ' gives the same result.
                                If param_data.type = Param_Type.PT_Numeric Then
                                    If InStr(param_data.format, "{") > 0 Then
                                        param_data.val = String.Format(param_data.format, param_data.val)
                                    Else
                                        param_data.val = Format(param_data.val, param_data.format)
                                    End If
                                End If

                                funcResult.Add(param_data, param_data.name)
                            End If
                        End If


                    Else

                        Dim obj_sub As Object = DirectCast(Field, System.Reflection.FieldInfo).GetValue(obj)
                        ' A non-primitive field holding Nothing raises here. The Catch then aborts
                        ' the whole build, but entries already added to the container stay.
                        If Not obj_sub.GetType.IsArray Then

                            If path = obj.GetType.Name Then
                                ' At the root, a nested object is keyed by its type name and its
                                ' path is extended by that name. A second root field of the same
                                ' type would reuse the key, and Collection.Add raises on a
                                ' duplicate key.
                                DataStructure_Container.Add(BuildDataStructure(obj_sub, path & "." & obj_sub.GetType.Name), obj_sub.GetType.Name)
                            Else
                                ' Below the root, nested objects are keyed and pathed by field
                                ' name instead.
                                funcResult.Add(BuildDataStructure(obj_sub, path & "." & Field.Name), Field.Name)
                            End If
                        Else ' array
                            ' Each element becomes its own Collection keyed "0", "1", and so on.
                            ' That is why DataStructure_GetStructure and the SetParam overloads
                            ' select elements with index.ToString.
                            Dim array_collection As New Collection
                            For item_index As Integer = 0 To CType(obj_sub, Array).Length - 1
                                Dim res_item As Collection
                                ' Elements are indexed late-bound. Non-primitive elements recurse
                                ' with their type name in the path and no index; primitive
                                ' elements pass item_index so their caption key gets the "_index"
                                ' suffix.
                                If Not (obj_sub(item_index).GetType().IsPrimitive) Then


                                    res_item = BuildDataStructure(obj_sub(item_index), path & "." & obj_sub(item_index).GetType.Name)
                                Else
                                    res_item = BuildDataStructure(obj_sub(item_index), path & "." & Field.Name, item_index)

                                End If

                                array_collection.Add(res_item, item_index.ToString)
                            Next
                            ' Root arrays are stored under the field name; deeper arrays are
                            ' stored under "Type.Field" in the returned Collection.
                            If path = obj.GetType.Name Then
                                DataStructure_Container.Add(array_collection, Field.Name)
                            Else
                                funcResult.Add(array_collection, obj.GetType().Name & "." & Field.Name)
                            End If
                        End If
                    End If
                Next
            End If
            Return funcResult

        Catch ex As Exception
            ' The full exception text is kept in error_message, and callers see only Nothing plus
            ' the ErrorAccur flag.
            error_message = "Error in BuildDataStructure:" + ex.ToString
            error_accur = True
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Walks fields the same way as BuildDataStructure but stores nothing for primitive or nested
    ''' object fields. Only array fields at the root add an entry: a Collection whose items are
    ''' Nothing, keyed by element index.
    ''' </summary>
    Public Sub UpdateDataStructure(ByVal obj As Object, ByVal path As String, Optional ByVal Containerindex As Integer = -1, Optional ByVal Paramindex As Integer = -1)

        Dim objType As Type = obj.GetType()
        Dim param_name As String
        Dim res As Object
        Try


            If GetType(Type).IsPrimitive Then

                res = (CType(obj, System.Reflection.FieldInfo)).GetValue(obj)
                param_name = objType.Name
                Exit Sub
            End If


            If objType.IsPrimitive Then

                param_name = GetParamNameFromPath(path, 1)
                res = obj
                Exit Sub
            End If

            If obj.GetType().GetFields().Length > 0 Then
                ' Unlike BuildDataStructure, this call has no binding flags, so public static
                ' fields are visited as well.
                Dim myFields() As Reflection.FieldInfo = objType.GetFields
                Dim Field As MemberInfo

                Dim index_para As Integer
                For index_para = 0 To myFields.Length - 1

                    Field = myFields(index_para)

                    If DirectCast(Field, System.Reflection.FieldInfo).FieldType.IsPrimitive Then

                        res = DirectCast(Field, System.Reflection.FieldInfo).GetValue(obj)
                        param_name = objType.Name + "." + Field.Name
                        If path = obj.GetType.Name Then
                            param_name = Field.Name
                        Else
                            param_name = objType.Name + "." + Field.Name
                        End If
                    Else

                        Dim obj_sub As Object = DirectCast(Field, System.Reflection.FieldInfo).GetValue(obj)
                        If obj_sub.GetType.IsArray Then



                            Dim array_collection As New Collection
                            Dim res_array As Collection = Nothing

                            For index As Integer = 0 To CType(obj_sub, Array).Length - 1
                                ' Each element is visited with its index passed as Containerindex,
                                ' and the path is extended by the field name.
                                UpdateDataStructure(obj_sub(index), path & "." & Field.Name, index)
                                array_collection.Add(res_array, index.ToString)
                            Next
                            If path = obj.GetType.Name Then
                                DataStructure_Container.Add(array_collection, Field.Name)
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            error_message = "Error in UpdateDataStructure:" + ex.ToString
            error_accur = True
            Exit Sub
        End Try

    End Sub


    ''' <summary>
    ''' Writes one DataTable row per record, starting at row and leaving row one past the last row
    ''' written. The rows must already exist, because dt.Rows(row) only indexes and never adds. col
    ''' and selected_field are read with the same index, so they need equal lengths; the default
    ''' selected_field holds only "val", which means col must then have exactly one entry.
    ''' </summary>
    Public Sub FillDataTable(ByRef dt As DataTable, ByVal src_data_name As String, ByVal col() As Integer, ByRef row As Integer, Optional ByVal selected_field() As String = Nothing, Optional ByVal src_data_index As Integer = -1)

        ' If the name or index is not found, src_data comes back Nothing, and the type test below
        ' raises because this method has no handler.
        Dim src_data As Object = DataStructure_GetStructure(src_data_name, src_data_index)
        Dim i As Integer
        Dim p As Object
        Dim j As Integer
        Dim item As Object

        If selected_field Is Nothing Then
            ReDim selected_field(0)
            selected_field(0) = "val"
        End If

        If dt.GetType.GetProperty("Rows") Is Nothing Then
            Exit Sub
        End If
        ' A single record, such as one picked by src_data_index, fills exactly one row.
        If Not src_data.GetType.Name = "Collection" Then
            For i = 0 To col.Length - 1
                dt.Rows(row)(col(i)) = GetParamFieldContent(selected_field(i), src_data)
            Next

            row = row + 1
        Else

            ' Each item is either a record, which fills one row, or a Collection such as an array
            ' element or a nested array, whose items each fill a row.
            For Each p In src_data
                If Not p.GetType.Name = "Collection" Then

                    For i = 0 To col.Length - 1
                        dt.Rows(row)(col(i)) = GetParamFieldContent(selected_field(i), p)
                    Next

                    row = row + 1

                Else

                    For Each item In p
                        For j = 0 To col.Length - 1
                            ' Items of a nested structure are paramData themselves. Items of an
                            ' array element are Collections holding their record at position 1,
                            ' because Collection indexing starts at 1.
                            If Not (item.GetType.Name = "paramData") Then
                                dt.Rows(row)(col(j)) = GetParamFieldContent(selected_field(j), item(1))
                            Else
                                dt.Rows(row)(col(j)) = GetParamFieldContent(selected_field(j), item)
                            End If
                        Next


                        row = row + 1
                    Next
                End If

            Next

        End If

    End Sub


    ''' <summary>
    ''' target must expose an Item(row, col) property, such as a grid. The pseudo-field "row" writes
    ''' the row counter itself. When paramNumberToDisplay is not "-1", every "#" in a caption is
    ''' replaced by it; for example, caption "Gain #" with "3" gives "Gain 3".
    ''' </summary>
    Public Sub Fill_Object(ByRef target As Object, ByVal src_data_name As String, ByVal col() As Integer, ByRef row As Integer, Optional ByVal selected_field() As String = Nothing, Optional ByVal src_data_index As Integer = -1, Optional ByVal paramNumberToDisplay As String = "-1")

        Dim src_data As Object = DataStructure_GetStructure(src_data_name, src_data_index)
        Dim i As Integer
        Dim p As Object
        Dim j As Integer
        Dim item As Object

        If selected_field Is Nothing Then
            ReDim selected_field(0)
            selected_field(0) = "val"
        End If
        ' Without an Item property, target is handed to FillDataTable, so it must then be a
        ' DataTable.
        If target.GetType.GetProperty("Item") Is Nothing Then
            FillDataTable(target, src_data_name, col, row, selected_field, src_data_index)
            Exit Sub
        End If
        If Not src_data.GetType.Name = "Collection" Then
            For i = 0 To col.Length - 1
                ' "row" is checked before GetParamFieldContent, which returns Nothing for any name
                ' it does not know.
                If selected_field(i).ToLower = "row" Then
                    target.Item(row, col(i)) = row

                Else

                    target.Item(row, col(i)) = GetParamFieldContent(selected_field(i), src_data)

                    ' Because And does not short-circuit, both comparisons are always evaluated.
                    If selected_field(i).ToLower = "caption" And Not (paramNumberToDisplay = "-1") Then
                        target.Item(row, col(i)) = target.Item(row, col(i)).ToString.Replace("#", paramNumberToDisplay)

                    End If
                End If
            Next

            row = row + 1
        Else

            ' Same three shapes as FillDataTable: a single record, records inside a Collection,
            ' and Collections inside a Collection, whose non-record items give up their record at
            ' position 1.
            For Each p In src_data
                If Not p.GetType.Name = "Collection" Then

                    For j = 0 To col.Length - 1
                        If selected_field(j).ToLower = "row" Then
                            target.Item(row, col(j)) = row

                        Else

                            target.Item(row, col(j)) = GetParamFieldContent(selected_field(j), p)
                            If selected_field(j).ToLower = "caption" And Not (paramNumberToDisplay = "-1") Then
                                target.Item(row, col(j)) = target.Item(row, col(j)).ToString.Replace("#", paramNumberToDisplay)

                            End If
                        End If

                    Next

                    row = row + 1

                Else

                    For Each item In p
                        For j = 0 To col.Length - 1
                            If selected_field(j).ToLower = "row" Then

                                target.Item(row, col(j)) = row

                            Else


                                If Not (item.GetType.Name = "paramData") Then
                                    target.Item(row, col(j)) = GetParamFieldContent(selected_field(j), item(1))
                                Else
                                    target.Item(row, col(j)) = GetParamFieldContent(selected_field(j), item)
                                End If
                                If selected_field(j).ToLower = "caption" And Not (paramNumberToDisplay = "-1") Then
                                    target.Item(row, col(j)) = target.Item(row, col(j)).ToString.Replace("#", paramNumberToDisplay)

                                End If
                            End If


                        Next


                        row = row + 1
                    Next
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Like the first overload, but records directly inside the fetched Collection are written only
    ''' if their name matches an entry in selected_members, ignoring case. Nested Collections always
    ''' pass, and everything inside them is written unfiltered, as is a single fetched record.
    ''' </summary>
    Public Sub Fill_Object(ByRef target As Object, ByVal src_data_name As String, ByVal col() As Integer, ByRef row As Integer, ByVal selected_field() As String, ByVal selected_members As List(Of String), Optional ByVal src_data_index As Integer = -1, Optional ByVal paramNumberToDisplay As String = "-1")

        Dim src_data As Object = DataStructure_GetStructure(src_data_name, src_data_index)
        Dim i As Integer
        Dim p As Object
        Dim j As Integer
        Dim item As Object

        If selected_field Is Nothing Then
            ReDim selected_field(0)
            selected_field(0) = "val"
        End If
        If target.GetType.GetProperty("Item") Is Nothing Then
            FillDataTable(target, src_data_name, col, row, selected_field, src_data_index)
            Exit Sub
        End If
        If Not src_data.GetType.Name = "Collection" Then
            For i = 0 To col.Length - 1
                If selected_field(i).ToLower = "row" Then
                    target.Item(row, col(i)) = row

                Else

                    target.Item(row, col(i)) = GetParamFieldContent(selected_field(i), src_data)

                    If selected_field(i).ToLower = "caption" And Not (paramNumberToDisplay = "-1") Then
                        target.Item(row, col(i)) = target.Item(row, col(i)).ToString.Replace("#", paramNumberToDisplay)

                    End If
                End If
            Next

            row = row + 1
        Else

            For Each p In src_data
                ' value_to_search must be set before Exists runs, since is_value_exist reads it.
                ' For Collections it keeps its previous value, but OrElse then skips Exists.
                If Not p.GetType.Name = "Collection" Then value_to_search = p.name
                If p.GetType.Name = "Collection" OrElse selected_members.Exists(AddressOf is_value_exist) Then
                    If Not p.GetType.Name = "Collection" Then

                        For j = 0 To col.Length - 1
                            If selected_field(j).ToLower = "row" Then
                                target.Item(row, col(j)) = row

                            Else

                                target.Item(row, col(j)) = GetParamFieldContent(selected_field(j), p)
                                If selected_field(j).ToLower = "caption" And Not (paramNumberToDisplay = "-1") Then
                                    target.Item(row, col(j)) = target.Item(row, col(j)).ToString.Replace("#", paramNumberToDisplay)

                                End If
                            End If

                        Next


                        row = row + 1
                    Else

                        For Each item In p
                            For j = 0 To col.Length - 1
                                If selected_field(j).ToLower = "row" Then

                                    target.Item(row, col(j)) = row

                                Else


                                    If Not (item.GetType.Name = "paramData") Then
                                        target.Item(row, col(j)) = GetParamFieldContent(selected_field(j), item(1))
                                    Else
                                        target.Item(row, col(j)) = GetParamFieldContent(selected_field(j), item)
                                    End If
                                    If selected_field(j).ToLower = "caption" And Not (paramNumberToDisplay = "-1") Then
                                        target.Item(row, col(j)) = target.Item(row, col(j)).ToString.Replace("#", paramNumberToDisplay)

                                    End If
                                End If


                            Next


                            row = row + 1
                        Next
                    End If
                End If
            Next

        End If
    End Sub


    ''' <summary>
    ''' Selected by its ArrayList fifth argument. It takes paramNumberToDisplay as an Integer with
    ''' -1 meaning no "#" substitution, and otherwise writes the same cells as the first overload.
    ''' </summary>
    Public Sub Fill_Object(ByRef target As Object, ByVal src_data_name As String, ByVal col() As Integer, ByRef row As Integer, ByVal FieldsToExclude As ArrayList, Optional ByVal selected_field() As String = Nothing, Optional ByVal src_data_index As Integer = -1, Optional ByVal paramNumberToDisplay As Integer = -1)

        Dim src_data As Object = DataStructure_GetStructure(src_data_name, src_data_index)
        Dim i As Integer
        Dim p As Object
        Dim j As Integer
        Dim item As Object

        If selected_field Is Nothing Then
            ReDim selected_field(0)
            selected_field(0) = "val"
        End If
        If target.GetType.GetProperty("Item") Is Nothing Then
            FillDataTable(target, src_data_name, col, row, selected_field, src_data_index)
            Exit Sub
        End If
        If Not src_data.GetType.Name = "Collection" Then
            For i = 0 To col.Length - 1
                If selected_field(i).ToLower = "row" Then
                    target.Item(row, col(i)) = row

                Else

                    target.Item(row, col(i)) = GetParamFieldContent(selected_field(i), src_data)

                    If selected_field(i).ToLower = "caption" And Not (paramNumberToDisplay = -1) Then
                        target.Item(row, col(i)) = target.Item(row, col(i)).ToString.Replace("#", paramNumberToDisplay.ToString)

                    End If
                End If
            Next

            row = row + 1
        Else

            For Each p In src_data
                If Not p.GetType.Name = "Collection" Then

                    For j = 0 To col.Length - 1
                        If selected_field(j).ToLower = "row" Then
                            target.Item(row, col(j)) = row

                        Else

                            target.Item(row, col(j)) = GetParamFieldContent(selected_field(j), p)
                            If selected_field(j).ToLower = "caption" And Not (paramNumberToDisplay = -1) Then
                                target.Item(row, col(j)) = target.Item(row, col(j)).ToString.Replace("#", paramNumberToDisplay.ToString)

                            End If
                        End If

                    Next

                    row = row + 1

                Else

                    For Each item In p
                        For j = 0 To col.Length - 1
                            If selected_field(j).ToLower = "row" Then

                                target.Item(row, col(j)) = row

                            Else


                                If Not (item.GetType.Name = "paramData") Then
                                    target.Item(row, col(j)) = GetParamFieldContent(selected_field(j), item(1))
                                Else
                                    target.Item(row, col(j)) = GetParamFieldContent(selected_field(j), item)
                                End If
                                If selected_field(j).ToLower = "caption" And Not (paramNumberToDisplay = -1) Then
                                    target.Item(row, col(j)) = target.Item(row, col(j)).ToString.Replace("#", paramNumberToDisplay.ToString)

                                End If
                            End If


                        Next


                        row = row + 1
                    Next
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' A missing name shows a message box and returns Nothing. With index above -1, the element
    ''' keyed by index.ToString is taken; for example, ("Gains", 1) gives container("Gains")("1").
    ''' If that element is missing, a message box is shown and the unindexed structure is returned.
    ''' </summary>
    Public Function DataStructure_GetStructure(ByVal data_struct_name As String, Optional ByVal index As Integer = -1) As Object

        Dim dataStructure As Object
        Try
            dataStructure = DataStructure_Container.Item(data_struct_name)
        Catch ex As Exception
            MsgBox("Error in GetDataStructure:" + ex.ToString)
            Return Nothing
        End Try

        If index > -1 Then
            Try
                dataStructure = dataStructure(index.ToString)
            Catch ex As Exception
                MsgBox("Error in GetDataStructure:" + ex.ToString)
            End Try
        End If

        Return dataStructure
    End Function


    ' set the structure parameters to the base structure (from get commands or from field files) 
    ' if param not exists add 
    '  used to create the base structure
    Public Function DataStructure_SetParamValue(ByVal param_path As String, ByVal value As Object, Optional ByVal ContainerIndex As Integer = -1, Optional ByVal ParamIndex As Integer = -1) As Boolean
        ' Resolves to the SetParam overload with fieldName defaulting to "", which
        ' UpdateParamField treats as "val". It returns True whether or not a record was found.
        SetParam(param_path, param_path, DataStructure_Container, value, ContainerIndex, ParamIndex)
        Return True

    End Function

    ' get param
    '  this function cannot get param as array 
    Public Function DataStructure_GetParamValue(ByVal param_path As String, Optional ByVal ContainerIndex As Integer = -1, Optional ByVal ParamIndex As Integer = -1) As Object
        ' Returns the whole stored paramData record, boxed, rather than its val.
        Return GetParam(param_path, param_path, DataStructure_Container, ContainerIndex, ParamIndex)

    End Function

    ' get param
    '  this function extract the param value from the base structure
    Private Function GetParam(ByVal param_path As String, ByVal paramName As String, ByVal Container As Object, Optional ByVal ContainerIndex As Integer = -1, Optional ByVal ParamIndex As Integer = -1)

        ' The first dotted segment selects a sub-Collection, and the call repeats on the rest. The
        ' leaf lookup, however, uses the full param_path, which matches how nested records are
        ' keyed; for example, "TxData.Freq" resolves to container("TxData")("TxData.Freq"). When a
        ' segment is missing and ContainerIndex is given, the element keyed by that index is used
        ' instead.
        Dim point_index As Integer = paramName.IndexOf(".")
        Dim retVal As Object = Nothing
        Dim param As String
        Dim param_extracted As String

        If point_index > -1 Then

            param = paramName.Substring(point_index + 1)
            param_extracted = paramName.Substring(0, point_index)
            Try
                Container = Container(param_extracted)
            Catch ex As Exception
                If ContainerIndex = -1 Then
                    Return Nothing
                End If
                Container = Container(ContainerIndex.ToString)
            End Try
            Return GetParam(param_path, param, Container, ContainerIndex, ParamIndex)
        Else

            Try

                retVal = Container(param_path)
            Catch ex As Exception

            Finally
                ' These fallback lookups run in Finally, outside the Try's handler, so a missing
                ' key here raises to the caller. With ParamIndex, the element of the array stored
                ' under param_path is entered and its record under param_path is read.
                If retVal Is Nothing Then
                    If ContainerIndex > -1 Then
                        If ParamIndex = -1 Then
                            retVal = Container(ContainerIndex.ToString)(param_path)
                        Else
                            retVal = Container(ContainerIndex.ToString)(param_path)(ParamIndex.ToString)
                            retVal = retVal(param_path)

                        End If

                    End If
                End If
            End Try
            Return retVal
        End If

    End Function

    ' set param
    '  used to set a param data to the base structure 
    ' set only the val
    Private Sub SetParam(ByVal param_path As String, ByVal paramName As String, ByVal Container As Object, ByVal value As Object, Optional ByVal ContainerIndex As Integer = -1, Optional ByVal ParamIndex As Integer = -1, Optional ByVal fieldName As String = "")

        ' Walks the path like GetParam. At the leaf it copies the stored record, changes one field
        ' and re-adds it under the same key. Collection.Add appends, so the updated record moves
        ' to the end, which changes the row order Fill_Object and FillDataTable produce. With no
        ' ContainerIndex, a missing key leaves the structure unchanged.
        Dim point_index As Integer = paramName.IndexOf(".")
        Dim param_data As New paramData
        Dim param As String
        Dim param_extracted As String
        Dim retVal As Object = Nothing

        If point_index > -1 Then

            param = paramName.Substring(point_index + 1)
            param_extracted = paramName.Substring(0, point_index)
            Try
                Container = Container(param_extracted)
            Catch ex As Exception
                If ContainerIndex = -1 Then
                    Exit Sub
                End If
                Container = Container(ContainerIndex.ToString)
            End Try
            SetParam(param_path, param, Container, value, ContainerIndex, ParamIndex)
        Else

            param_data = New paramData
            Try

                retVal = Container(param_path)


                ' The ByRef UpdateParamField copies every field of retVal first, so fields other
                ' than the one being set survive the replacement.
                UpdateParamField(param_data, fieldName, value, retVal)
                ' Removing before adding is needed because Collection.Add raises on a key that is
                ' already present.
                Container.remove(param_path)

                Container.Add(param_data, param_path)
            Catch ex As Exception

            Finally
                If retVal Is Nothing Then
                    If ContainerIndex > -1 Then
                        If ParamIndex = -1 Then
                            retVal = Container(ContainerIndex.ToString)(param_path)

                            UpdateParamField(param_data, fieldName, value, retVal)
                            Container(ContainerIndex.ToString).remove(param_path)

                            Container(ContainerIndex.ToString).Add(param_data, param_path)


                        Else
                            ' Array elements hold their record at position 1 under the key
                            ' param_path. After remove(1) and Add, the element again holds a
                            ' single record.
                            retVal = Container(ContainerIndex.ToString)(param_path)(ParamIndex.ToString)(1)
                            UpdateParamField(param_data, fieldName, value, retVal)
                            Container(ContainerIndex.ToString)(param_path)(ParamIndex.ToString).remove(1)
                            Container(ContainerIndex.ToString)(param_path)(ParamIndex.ToString).Add(param_data, param_path)


                        End If

                    End If

                End If
            End Try
        End If

    End Sub

    ' not in use
    Private Sub SetParam_op(ByVal param_path As String, ByVal paramName As String, ByVal Container As Object, ByVal value As Object, Optional ByVal ContainerIndex As Integer = -1, Optional ByVal ParamIndex As Integer = -1)


        Dim point_index As Integer = paramName.IndexOf(".")
        Dim param_data As New paramData
        Dim param As String
        Dim param_extracted As String
        Dim retVal As Object = Nothing

        If point_index > -1 Then

            param = paramName.Substring(point_index + 1)
            param_extracted = paramName.Substring(0, point_index)
            Try
                Container = Container(param_extracted)
            Catch ex As Exception
                If ContainerIndex = -1 Then
                    Exit Sub
                End If
                Container = Container(ContainerIndex.ToString)
            End Try
            SetParam(param_path, param, Container, value, ContainerIndex, ParamIndex)
        Else
            param_data = New paramData
            Try
                If ContainerIndex > -1 Then
                    SetParam(ContainerIndex.ToString, "", Container, value, ContainerIndex, ParamIndex)
                    Exit Sub
                End If

                retVal = Container(param_path)


            Catch ex As Exception

            Finally
                If retVal Is Nothing Then
                    If ContainerIndex > -1 Then
                        If ParamIndex = -1 Then
                            param_data.desc = Container(ContainerIndex.ToString)(param_path).desc
                            param_data.format = Container(ContainerIndex.ToString)(param_path).format
                            param_data.name = Container(ContainerIndex.ToString)(param_path).name
                            Container(ContainerIndex.ToString).remove(param_path)

                            Container(ContainerIndex.ToString).Add(param_data, param_path)


                        Else
                            param_data.desc = Container(ContainerIndex.ToString)(param_path)(ParamIndex.ToString)(param_path)(ParamIndex.ToString)(param_path).desc
                            param_data.format = Container(ContainerIndex.ToString)(param_path)(ParamIndex.ToString)(param_path)(ParamIndex.ToString)(param_path).format
                            param_data.name = Container(ContainerIndex.ToString)(param_path)(ParamIndex.ToString)(param_path)(ParamIndex.ToString)(param_path).name
                            Container(ContainerIndex.ToString)(param_path)(ParamIndex.ToString).remove(param_path)
                            Container(ContainerIndex.ToString).Add(param_data, param_path)


                        End If

                    End If

                End If
            End Try
        End If

    End Sub

    ' set param 
    ' used to set param data as param attributes
    Private Sub SetParam(ByVal param_path As String, ByVal paramName As String, ByVal Container As Object, ByVal value As paramData, Optional ByVal ContainerIndex As Integer = -1, Optional ByVal ParamIndex As Integer = -1)

        ' Replaces the whole record at the leaf key, without error handling. Collection.Remove
        ' raises if the key is absent, so this overload only replaces and never inserts.
        Dim point_index As Integer = paramName.IndexOf(".")
        Dim param As String
        Dim param_extracted As String
        If point_index > -1 Then

            param = paramName.Substring(point_index + 1)
            param_extracted = paramName.Substring(0, point_index)

            Container = Container(param_extracted)
            SetParam(param_path, param, Container, value)
        Else

            Container.remove(param_path)
            Container.add(value, param_path)


        End If

    End Sub

    ' set param 
    '  used to set param data to the base structure
    ' used to set only one attribute
    Private Sub SetParam(ByVal param_path As String, ByVal paramName As String, ByVal Container As Object, ByVal value As Object, ByVal fieldToSet As String, Optional ByVal ContainerIndex As Integer = -1, Optional ByVal ParamIndex As Integer = -1)

        ' Only desc, format, name and val are carried over from the stored record. Caption, type,
        ' MinVal, MaxVal and index of the re-added record take their default values. fieldToSet
        ' names other than the four handled ones leave the copy as read.
        Dim point_index As Integer = paramName.IndexOf(".")
        Dim param_data As New paramData
        Dim param As String
        Dim param_extracted As String
        If point_index > -1 Then

            param = paramName.Substring(point_index + 1)
            param_extracted = paramName.Substring(0, point_index)

            Container = Container(param_extracted)
            SetParam(param_path, param, Container, value)
        Else

            param_data.desc = Container(param_path).desc
            param_data.format = Container(param_path).format
            param_data.name = Container(param_path).name
            param_data.val = Container(param_path).val
            Select Case fieldToSet
                Case "desc"
                    param_data.desc = CType(value, String)
                Case "format"
                    param_data.format = CType(value, String)
                Case "name"
                    param_data.name = CType(value, String)
                Case "val"
                    param_data.val = value
            End Select

            Container.remove(param_path)
            Container.add(param_data, param_path)


        End If

    End Sub


    ''' <summary>
    ''' Replaces the whole record at the leaf, like the paramData overload above.
    ''' </summary>
    Private Sub SetParam(ByVal param_path As String, ByVal paramName As String, ByVal Container As Object, ByVal value As paramData, ByVal fieldToSet As String, Optional ByVal ContainerIndex As Integer = -1, Optional ByVal ParamIndex As Integer = -1)

        Dim point_index As Integer = paramName.IndexOf(".")
        Dim param As String
        Dim param_extracted As String
        If point_index > -1 Then

            param = paramName.Substring(point_index + 1)
            param_extracted = paramName.Substring(0, point_index)

            Container = Container(param_extracted)
            SetParam(param_path, param, Container, value)
        Else

            Container.remove(param_path)
            Container.add(value, param_path)


        End If

    End Sub

    ' get param name from path
    ' param path with be            net_ns.tx.name
    '  function will return param anme from the param path
    Private Function GetParamNameFromPath(ByVal path As String, ByVal NameFromLevel As Integer) As String

        Dim param_name As String = ""
        ' Drops the first NameFromLevel segments and rejoins the rest with dots. For example,
        ' "Cfg.TxData.Levels" with level 1 gives "TxData.Levels". A level at or beyond the segment
        ' count gives "".
        Dim sp() As String = path.Split(New Char() {"."})
        Dim i As Short = sp.Length - 1
        Dim j As Short

        If NameFromLevel >= sp.Length Then
            Return ""
        End If

        For j = NameFromLevel To sp.Length - 1
            If Not param_name = "" Then
                param_name = param_name + "."
            End If
            param_name = param_name + sp(j)
        Next

        Return param_name

    End Function


    ' get param field content
    '  used to read paramData fields
    Private Function GetParamFieldContent(ByVal field_name_to_get As String, ByVal param As paramData) As Object

        ' Unknown names, including the pseudo-field "row", fall through and return Nothing.
        ' Passing a Collection instead of a record raises when it is converted to paramData.
        Dim field_value As Object = Nothing
        Select Case field_name_to_get
            Case "caption"
                field_value = param.caption
            Case "desc"
                field_value = param.desc
            Case "format"
                field_value = param.format
            Case "name"
                field_value = param.name
            Case "val"
                field_value = param.val
            Case "min"
                field_value = param.MinVal
            Case "max"
                field_value = param.MaxVal
        End Select

        Return field_value

    End Function


    ' copy param 
    '  used to copy paramData
    Private Sub CopyParam(ByRef target As paramData, ByVal src As paramData)

        ' target is ByRef so the caller's structure, not a local copy, receives all nine fields.
        target.caption = src.caption
        target.desc = src.desc
        target.format = src.format
        target.name = src.name
        target.val = src.val
        target.MinVal = src.MinVal
        target.MaxVal = src.MaxVal
        target.type = src.type
        target.index = src.index

    End Sub

    ' update param field
    Private Sub UpdateParamField(ByVal param_to_update As paramData, ByVal fieldToUpdate As String, ByVal value As Object)

        Select Case fieldToUpdate
            Case "caption"
                param_to_update.caption = value
            Case "desc"
                param_to_update.desc = value
            Case "format"
                param_to_update.format = value
            Case "name"
                param_to_update.name = value
            Case "val"
                param_to_update.val = value
            Case "min"
                param_to_update.MinVal = value
            Case "max"
                param_to_update.MaxVal = value

        End Select


    End Sub

    ' update param field
    Private Sub UpdateParamField(ByRef param_to_update As paramData, ByVal fieldToUpdate As String, ByVal value As Object, ByVal param_src As Object)

        ' param_src is a boxed record read from a Collection. Copying it first keeps every field
        ' that is not being updated, and the empty field name is handled like "val".
        If Not param_src Is Nothing Then
            CopyParam(param_to_update, param_src)
        End If

        Select Case fieldToUpdate
            Case "caption"
                param_to_update.caption = value
            Case "desc"
                param_to_update.desc = value
            Case "format"
                param_to_update.format = value
            Case "name"
                param_to_update.name = value
            Case "val", ""
                param_to_update.val = value
            Case "min"
                param_to_update.MinVal = value
            Case "max"
                param_to_update.MaxVal = value

        End Select


    End Sub

    ''' <summary>
    ''' Returns "" when no caption Collection is set or the key is missing, since the lookup's
    ''' exception is swallowed. Array items look up "key_index"; for example, "Gains" with index 2
    ''' looks up "Gains_2".
    ''' </summary>
    Private Function GetCaption(ByVal key As String, ByVal index As Integer) As String
        ' return the caption of the key add index to the key ( key_index)

        Dim caption As String = ""
        Try
            If Not index = -1 Then
                key = key + "_" + index.ToString
            End If
            If Not params_caption Is Nothing Then
                If key.ToLower.Contains("dummy") Then
                    caption = "---"
                Else
                    caption = params_caption(key)
                End If
            End If
        Catch ex As Exception

        End Try
        Return caption
    End Function

    ''' <summary>
    ''' Returns "{0.0}" when no format Collection is set or the key is missing.
    ''' </summary>
    Private Function GetFormat(ByVal key As String) As String

        Dim format As String = "{0.0}"
        Try

            If Not params_format Is Nothing Then
                format = params_format(key)

            End If

        Catch ex As Exception

        End Try
        Return format
    End Function

    ''' <summary>
    ''' Returns PT_Numeric when no type Collection is set or the key is missing, so untyped fields
    ''' count as numeric.
    ''' </summary>
    Private Function GetParamType(ByVal key As String) As Param_Type

        Dim param_type As Param_Type = Param_Type.PT_Numeric
        Try
            If Not params_types Is Nothing Then
                param_type = params_types(key)
            End If

        Catch ex As Exception

        End Try
        Return param_type
    End Function

    ''' <summary>
    ''' Predicate for List.Exists that compares each list entry with value_to_search, ignoring case.
    ''' A Nothing entry in the list raises at s.ToLower.
    ''' </summary>
    Private Function is_value_exist(ByVal s As String) As Boolean
        If s.ToLower = value_to_search.ToString.ToLower Then
            Return True
        End If
        Return False
    End Function
End Class
