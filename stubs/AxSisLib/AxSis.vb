' Stand-in for the map engine ActiveX control that the library wraps, which cannot be had here (no
' COM, no vendor build). It holds its whole state in memory and does the work the library asks of it
' on that state. It draws nothing beyond a blank control, and it grants no licence level.

''' <summary>
''' The pointer's position in map coordinates.
''' </summary>
Public Class _DSisEvents_MouseTrackEvent
    Public x As Double
    Public y As Double
End Class

Public Class _DSisEvents_AppCommandEvent
End Class

''' <summary>
''' Derives from Control, not from AxHost, which a generated ActiveX wrapper derives from, so no COM
''' object is created and OcxState is only kept as a value, restoring no saved control state.
''' </summary>
Public Class AxSis
    Inherits Control
    Implements ISupportInitialize

    ''' <summary>
    ''' Properties are keyed by name without the type suffix, ignoring case. Geometries are lists of
    ''' x, y, z points.
    ''' </summary>
    <Serializable> Private Class Item
        Public Props As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public Geoms As New List(Of List(Of Double()))

        Public Sub CopyFrom(ByVal other As Item)
            Props = New Dictionary(Of String, Object)(other.Props, StringComparer.OrdinalIgnoreCase)
            Geoms = other.Geoms.Select(Function(g) g.Select(Function(p) CType(p.Clone(), Double())).ToList()).ToList()
        End Sub

        Public Function Points() As IEnumerable(Of Double())
            Return Geoms.SelectMany(Function(g) g)
        End Function
    End Class

    <Serializable> Private Class Dataset
        Public Name As String
        Public Items As New List(Of Item)
        ' Each column is its description and its formula, the property it shows.
        Public Columns As New List(Of String())
    End Class

    ''' <summary>
    ''' What SaveSwd writes and LoadSwd reads back.
    ''' </summary>
    <Serializable> Private Class Workspace
        Public Datasets As New List(Of Dataset)
        Public Overlays As New List(Of Dictionary(Of String, Object))
        Public View As Double() = {0, 0, 0, 100, 100, 0}
        Public NextId As Integer = 1
    End Class

    Private Class Locus
        Public Rect As Double() = {0, 0, 0, 0}
        Public GeometryTest As Integer
        Public TestMode As Integer
    End Class

    Private Class CursorState
        Public Records As List(Of Item)
        Public Fields As List(Of String())
        Public Position As Integer
    End Class

    Private ws As New Workspace
    Private SystemProps As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private WindowProps As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    ' The current item is a working copy of CurStored, which is Nothing until a new item is stored.
    Private Cur As Item
    Private CurStored As Item
    Private NewPath As List(Of Double())
    Private Schemas As New Dictionary(Of String, List(Of String()))(StringComparer.OrdinalIgnoreCase)
    Private LoadedSchema As New List(Of String())
    Private Lists As New Dictionary(Of String, List(Of Item))(StringComparer.OrdinalIgnoreCase)
    Private Cursors As New Dictionary(Of String, CursorState)(StringComparer.OrdinalIgnoreCase)
    Private Loci As New Dictionary(Of String, Locus)(StringComparer.OrdinalIgnoreCase)
    ' Each filter is its property, operator and value.
    Private Filters As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase)

    Public Event MouseTrack(ByVal sender As Object, ByVal e As _DSisEvents_MouseTrackEvent)
    Public Event AppCommand(ByVal sender As Object, ByVal e As _DSisEvents_AppCommandEvent)

    Public Property LicenceKey As String
    Public Property LicenceSuffix As String
    Public Property TrackMouse As Boolean
    Public Property OcxState As AxHost.State

    ''' <summary>
    ''' No licence can be granted here: whatever level is asked for and whatever key is set, the
    ''' level stays 0, unlicensed.
    ''' </summary>
    Public Property Level As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub

    '--- properties of the current item (0), system (2), window (4), overlay (5), schema (11) and schema column (12)

    Private Function Props(ByVal type As Integer, ByVal index As Integer) As Dictionary(Of String, Object)
        Select Case type
            Case 0
                Return CurrentItem().Props
            Case 2
                Return SystemProps
            Case 4
                WindowProps("_nOverlay") = ws.Overlays.Count
                Return WindowProps
            Case 5
                Return ws.Overlays(index)
            Case 11
                Return New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"_nColumns", LoadedSchema.Count}}
            Case 12
                Return New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"_description", LoadedSchema(index)(0)}, {"_formula", LoadedSchema(index)(1)}}
        End Select
        Throw New ArgumentException("Unknown object type " & type)
    End Function

    ''' <summary>
    ''' A property's name without its one trailing type suffix.
    ''' </summary>
    Private Shared Function Key(ByVal name As String) As String
        Return If(name.Length > 0 AndAlso "&#$".IndexOf(name(name.Length - 1)) >= 0, name.Substring(0, name.Length - 1), name)
    End Function

    Private Shared Function PropValue(ByVal properties As Dictionary(Of String, Object), ByVal name As String) As Object
        Dim v As Object = Nothing
        properties.TryGetValue(Key(name), v)
        Return v
    End Function

    Private Shared Function ToInt(ByVal v As Object) As Integer
        Return Convert.ToInt32(If(v, 0), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToFlt(ByVal v As Object) As Double
        Return Convert.ToDouble(If(v, 0), CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToStr(ByVal v As Object) As String
        Return Convert.ToString(If(v, ""), CultureInfo.InvariantCulture)
    End Function

    Public Function GetInt(ByVal type As Integer, ByVal index As Integer, ByVal name As String) As Integer
        Return ToInt(PropValue(Props(type, index), name))
    End Function

    Public Function GetFlt(ByVal type As Integer, ByVal index As Integer, ByVal name As String) As Double
        Return ToFlt(PropValue(Props(type, index), name))
    End Function

    Public Function GetStr(ByVal type As Integer, ByVal index As Integer, ByVal name As String) As String
        Return ToStr(PropValue(Props(type, index), name))
    End Function

    Public Function SetInt(ByVal type As Integer, ByVal index As Integer, ByVal name As String, ByVal value As Integer) As Integer
        Return SetProperty(type, index, name, value)
    End Function

    Public Function SetFlt(ByVal type As Integer, ByVal index As Integer, ByVal name As String, ByVal value As Double) As Integer
        Return SetProperty(type, index, name, value)
    End Function

    Public Function SetStr(ByVal type As Integer, ByVal index As Integer, ByVal name As String, ByVal value As String) As Integer
        Return SetProperty(type, index, name, value)
    End Function

    Public Function SetProperty(ByVal type As Integer, ByVal index As Integer, ByVal name As String, ByVal value As Object) As Integer
        Props(type, index)(Key(name)) = value
        Return 0
    End Function

    '--- overlays, datasets and workspaces

    Private Function OverlayDataset(ByVal overlayIndex As Integer) As Dataset
        Return ws.Datasets(ToInt(ws.Overlays(overlayIndex)("_nDataset")))
    End Function

    ''' <summary>
    ''' Reads an ASCII database file: comma-separated text whose first line names the columns. X, Y
    ''' and, where present, Z give each record's point. Returns non-zero, adding nothing, when the
    ''' file cannot be read.
    ''' </summary>
    Public Function ImportDataset(ByVal fileName As String, ByVal overlayIndex As Short) As Integer
        Dim ds As New Dataset With {.Name = Path.GetFileNameWithoutExtension(fileName)}
        Try
            Dim lines() As String = File.ReadAllLines(fileName)
            Dim fields As Func(Of String, String()) = Function(text) text.Split(","c).Select(Function(f) f.Trim().Trim(""""c)).ToArray()
            Dim names() As String = fields(lines(0))
            For Each line As String In lines.Skip(1).Where(Function(l) l.Trim() <> "")
                Dim values() As String = fields(line)
                Dim it As Item = NewItem(0, New List(Of Double()))
                For c As Integer = 0 To names.Length - 1
                    Dim d As Double
                    it.Props(names(c)) = If(Double.TryParse(values(c), NumberStyles.Float, CultureInfo.InvariantCulture, d), CObj(d), values(c))
                Next
                it.Geoms(0).Add(New Double() {CDbl(it.Props("X")), CDbl(it.Props("Y")), ToFlt(PropValue(it.Props, "Z"))})
                ds.Items.Add(it)
            Next
            ds.Columns = names.Select(Function(n) New String() {n, n}).ToList()
        Catch ex As Exception
            Return 1
        End Try
        ws.Datasets.Add(ds)
        Dim overlay As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"_name", ds.Name}, {"_status", 3}, {"_nDataset", ws.Datasets.Count - 1}}
        ws.Overlays.Insert(Math.Min(CInt(overlayIndex), ws.Overlays.Count), overlay)
        Return 0
    End Function

    ''' <summary>
    ''' AComAddOverlay is the add-overlay dialog: the chosen file is imported as a new last overlay.
    ''' </summary>
    Public Sub DoCommand(ByVal command As String)
        If command = "AComAddOverlay" Then
            Using ofd As New OpenFileDialog With {.Filter = "ASCII database files|*"}
                If ofd.ShowDialog() = DialogResult.OK Then ImportDataset(ofd.FileName, ws.Overlays.Count)
            End Using
        End If
    End Sub

    Public Sub RemoveOverlay(ByVal index As Integer)
        ws.Overlays.RemoveAt(index)
    End Sub

    Public Function SaveSwd(ByVal fileName As String) As Integer
        Using fs As FileStream = File.Create(fileName)
            Call New BinaryFormatter().Serialize(fs, ws)
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' Replaces the workspace with the one saved in the file. Returns non-zero, changing nothing,
    ''' when the name is empty or the file cannot be read.
    ''' </summary>
    Public Function LoadSwd(ByVal fileName As String) As Short
        Try
            Using fs As FileStream = File.OpenRead(fileName)
                ws = CType(New BinaryFormatter().Deserialize(fs), Workspace)
            End Using
        Catch ex As Exception
            Return 1
        End Try
        Return 0
    End Function

    Public Sub GetOverlaySchema(ByVal overlayIndex As Integer, ByVal schemaName As String)
        Schemas(schemaName) = New List(Of String())(OverlayDataset(overlayIndex).Columns)
    End Sub

    Public Sub LoadSchema(ByVal schemaName As String)
        LoadedSchema = Schemas(schemaName)
    End Sub

    Public Function GetDatasetExtent(ByVal dataset As Integer) As String
        Return Extent(ws.Datasets(dataset).Items)
    End Function

    '--- the view, extents and positions

    Private Shared Function NumberText(ByVal values As IEnumerable(Of Double)) As String
        Return String.Join(",", values.Select(Function(v) v.ToString(CultureInfo.InvariantCulture)))
    End Function

    Private Shared Function Numbers(ByVal text As String) As Double()
        Return text.Split(","c).Select(Function(f) Double.Parse(f, CultureInfo.InvariantCulture)).ToArray()
    End Function

    ''' <summary>
    ''' The box around the points, x1,y1,z1,x2,y2,z2; all 0 when there are none.
    ''' </summary>
    Private Shared Function Bounds(ByVal points As IEnumerable(Of Double())) As Double()
        Dim pts As List(Of Double()) = points.ToList()
        If pts.Count = 0 Then Return New Double(5) {}
        Return Enumerable.Range(0, 6).Select(Function(i) If(i < 3, pts.Min(Function(p) p(i)), pts.Max(Function(p) p(i - 3)))).ToArray()
    End Function

    Private Shared Function Extent(ByVal items As IEnumerable(Of Item)) As String
        Return NumberText(Bounds(items.SelectMany(Function(it) it.Points())))
    End Function

    Public Sub SetViewExtent(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double)
        ws.View = {Math.Min(x1, x2), Math.Min(y1, y2), Math.Min(z1, z2), Math.Max(x1, x2), Math.Max(y1, y2), Math.Max(z1, z2)}
    End Sub

    Public Function GetViewExtent() As String
        Return NumberText(ws.View)
    End Function

    Public Sub SplitExtent(ByRef x1 As Double, ByRef y1 As Double, ByRef z1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef z2 As Double, ByVal extent As String)
        Dim v() As Double = Numbers(extent)
        x1 = v(0) : y1 = v(1) : z1 = v(2) : x2 = v(3) : y2 = v(4) : z2 = v(5)
    End Sub

    Public Sub SplitPos(ByRef x As Double, ByRef y As Double, ByRef z As Double, ByVal position As String)
        Dim v() As Double = Numbers(position)
        x = v(0) : y = v(1) : z = v(2)
    End Sub

    '--- the mouse

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Track(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Track(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        Track(e)
    End Sub

    Private Sub Track(ByVal e As MouseEventArgs)
        If Not TrackMouse Then Return
        Dim v() As Double = ws.View
        RaiseEvent MouseTrack(Me, New _DSisEvents_MouseTrackEvent With {.x = v(0) + e.X * (v(3) - v(0)) / Width, .y = v(4) - e.Y * (v(4) - v(1)) / Height})
    End Sub

    '--- new items and the current item

    Private Function NewItem(ByVal dimension As Integer, ByVal points As List(Of Double())) As Item
        Dim it As New Item
        it.Props("_id") = ws.NextId
        ws.NextId += 1
        it.Props("_dimension") = dimension
        it.Props("_closed") = If(dimension = 2, 1, 0)
        it.Geoms.Add(points)
        Return it
    End Function

    Private Function CurrentItem() As Item
        If Cur Is Nothing Then Throw New InvalidOperationException("There is no current item")
        Return Cur
    End Function

    Private Sub Open(ByVal stored As Item)
        Cur = New Item
        Cur.CopyFrom(stored)
        CurStored = stored
    End Sub

    Public Sub CreatePoint(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal shape As String, ByVal angle As Double, ByVal scale As Double)
        Cur = NewItem(0, New List(Of Double()) From {New Double() {x, y, z}})
        CurStored = Nothing
        Cur.Props("_shape") = shape : Cur.Props("_angle") = angle : Cur.Props("_scale") = scale
    End Sub

    Public Sub MoveTo(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        NewPath = New List(Of Double()) From {New Double() {x, y, z}}
    End Sub

    Public Sub LineTo(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        NewPath.Add(New Double() {x, y, z})
    End Sub

    Public Function StoreAsLine() As Integer
        Cur = NewItem(1, NewPath)
        CurStored = Nothing
        Return 0
    End Function

    Public Function StoreAsArea() As Integer
        If Not NewPath.Last().SequenceEqual(NewPath(0)) Then NewPath.Add(CType(NewPath(0).Clone(), Double()))
        Cur = NewItem(2, NewPath)
        CurStored = Nothing
        Return 0
    End Function

    ''' <summary>
    ''' A new current item goes into the dataset of the default overlay; an opened one is written
    ''' back to the item it came from.
    ''' </summary>
    Public Sub UpdateItem()
        If CurStored Is Nothing Then
            CurStored = New Item
            OverlayDataset(GetInt(4, 0, "_nDefaultOverlay&")).Items.Add(CurStored)
        End If
        CurStored.CopyFrom(CurrentItem())
    End Sub

    Public Function GetNumGeom() As Integer
        Return CurrentItem().Geoms.Count
    End Function

    Public Function GetGeomNumPt(ByVal geom As Integer) As Integer
        Return CurrentItem().Geoms(geom).Count
    End Function

    Public Function GetGeomPt(ByVal geom As Integer, ByVal pt As Integer) As String
        Return NumberText(CurrentItem().Geoms(geom)(pt))
    End Function

    Public Sub SetGeomPt(ByVal geom As Integer, ByVal pt As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double)
        CurrentItem().Geoms(geom)(pt) = New Double() {x, y, z}
    End Sub

    Public Sub InsertGeomPt(ByVal geom As Integer, ByVal pt As Integer, ByVal x As Double, ByVal y As Double, ByVal z As Double)
        CurrentItem().Geoms(geom).Insert(pt, New Double() {x, y, z})
    End Sub

    Public Sub DeleteGeomPt(ByVal geom As Integer, ByVal pt As Integer)
        CurrentItem().Geoms(geom).RemoveAt(pt)
    End Sub

    '--- loci and property filters

    Private Function LocusNamed(ByVal name As String) As Locus
        If Not Loci.ContainsKey(name) Then Loci(name) = New Locus
        Return Loci(name)
    End Function

    Public Sub CreateRectLocus(ByVal name As String, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        LocusNamed(name).Rect = {Math.Min(x1, x2), Math.Min(y1, y2), Math.Max(x1, x2), Math.Max(y1, y2)}
    End Sub

    Public Sub ChangeLocusTestMode(ByVal name As String, ByVal geometryTest As Integer, ByVal testMode As Integer)
        Dim l As Locus = LocusNamed(name)
        l.GeometryTest = geometryTest
        l.TestMode = testMode
    End Sub

    ''' <summary>
    ''' The test mode says what of the item is tested: its first point (0) or the box around its
    ''' points. The geometry test says how that relates to the locus rectangle.
    ''' </summary>
    Private Shared Function InLocus(ByVal it As Item, ByVal l As Locus) As Boolean
        Dim b() As Double = Bounds(If(l.TestMode = 0, it.Geoms(0).Take(1), it.Points()))
        Dim a() As Double = {b(0), b(1), b(3), b(4)}
        Dim r() As Double = l.Rect
        Dim meets As Boolean = a(0) <= r(2) AndAlso a(2) >= r(0) AndAlso a(1) <= r(3) AndAlso a(3) >= r(1)
        Dim inside As Boolean = r(0) <= a(0) AndAlso a(2) <= r(2) AndAlso r(1) <= a(1) AndAlso a(3) <= r(3)
        Dim around As Boolean = a(0) <= r(0) AndAlso r(2) <= a(2) AndAlso a(1) <= r(1) AndAlso r(3) <= a(3)
        Select Case l.GeometryTest
            Case 0 ' equal
                Return inside AndAlso around
            Case 1 ' disjoint
                Return Not meets
            Case 3 ' touch: the boundaries meet, the interiors don't
                Return meets AndAlso Not (a(0) < r(2) AndAlso a(2) > r(0) AndAlso a(1) < r(3) AndAlso a(3) > r(1))
            Case 6 ' within: the item contains the locus
                Return around
            Case 7 ' contain: the locus contains the item
                Return inside
            Case 8 ' overlap
                Return meets AndAlso Not inside AndAlso Not around
        End Select
        Return meets ' intersect, cross and crossby
    End Function

    ''' <summary>
    ''' A formula is one comparison, property op value, the value a number or a quoted string.
    ''' </summary>
    Public Sub CreatePropertyFilter(ByVal name As String, ByVal formula As String)
        Dim m As Match = Regex.Match(formula, "^\s*([^<>=\s]+)\s*(<>|<=|>=|=|<|>)\s*(.*?)\s*$")
        If Not m.Success Then Throw New ArgumentException("Not a property filter formula: " & formula)
        Filters(name) = {m.Groups(1).Value, m.Groups(2).Value, m.Groups(3).Value}
    End Sub

    Private Shared Function Passes(ByVal it As Item, ByVal f() As String) As Boolean
        Dim v As Object = PropValue(it.Props, f(0))
        Dim c As Integer
        If f(2).StartsWith("""") OrElse f(2).StartsWith("'") Then
            c = String.Compare(ToStr(v), f(2).Trim(""""c, "'"c), StringComparison.OrdinalIgnoreCase)
        Else
            c = ToFlt(v).CompareTo(Double.Parse(f(2), CultureInfo.InvariantCulture))
        End If
        Select Case f(1)
            Case "=" : Return c = 0
            Case "<>" : Return c <> 0
            Case "<" : Return c < 0
            Case ">" : Return c > 0
            Case "<=" : Return c <= 0
        End Select
        Return c >= 0
    End Function

    '--- named lists

    Private Function ListNamed(ByVal name As String) As List(Of Item)
        If Not Lists.ContainsKey(name) Then Lists(name) = New List(Of Item)
        Return Lists(name)
    End Function

    Public Sub ScanOverlay(ByVal listName As String, ByVal overlayIndex As Integer, ByVal filterName As String, ByVal locusName As String)
        Lists(listName) = OverlayDataset(overlayIndex).Items.Where(Function(it) (filterName = "" OrElse Passes(it, Filters(filterName))) AndAlso (locusName = "" OrElse InLocus(it, Loci(locusName)))).ToList()
    End Sub

    Public Sub CreateListFromOverlay(ByVal overlayIndex As Integer, ByVal listName As String)
        Lists(listName) = OverlayDataset(overlayIndex).Items.ToList()
    End Sub

    Public Function GetListSize(ByVal list As String) As Integer
        Return ListNamed(list).Count
    End Function

    Public Function GetListItemInt(ByVal list As String, ByVal index As Integer, ByVal prop As String) As Integer
        Return ToInt(PropValue(ListNamed(list)(index).Props, prop))
    End Function

    Public Function GetListItemStr(ByVal list As String, ByVal index As Integer, ByVal prop As String) As String
        Return ToStr(PropValue(ListNamed(list)(index).Props, prop))
    End Function

    Public Function GetListItemFlt(ByVal list As String, ByVal index As Integer, ByVal prop As String) As Double
        Return ToFlt(PropValue(ListNamed(list)(index).Props, prop))
    End Function

    Public Sub OpenList(ByVal list As String, ByVal index As Integer)
        Open(ListNamed(list)(index))
    End Sub

    Public Function GetListExtent(ByVal list As String) As String
        Return Extent(ListNamed(list))
    End Function

    Public Sub EmptyList(ByVal list As String)
        ListNamed(list).Clear()
    End Sub

    Public Sub AddToList(ByVal list As String)
        ListNamed(list).Add(If(CurStored, CurrentItem()))
    End Sub

    Public Sub CleanLines(ByVal list As String, ByVal tolerance As Double, ByVal flags As Integer)
        For Each g As List(Of Double()) In ListNamed(list).SelectMany(Function(it) it.Geoms)
            Dim i As Integer = 1
            While i < g.Count
                If Math.Sqrt((g(i)(0) - g(i - 1)(0)) ^ 2 + (g(i)(1) - g(i - 1)(1)) ^ 2) < tolerance Then g.RemoveAt(i) Else i += 1
            End While
        Next
    End Sub

    '--- cursors

    ''' <summary>
    ''' The fields are the dataset's schema columns, or the comma-separated property names given.
    ''' </summary>
    Private Function OpenCursor(ByVal name As String, ByVal records As List(Of Item), ByVal ds As Dataset, ByVal fields As String) As Integer
        Dim c As New CursorState With {.Records = records, .Fields = If(ds Is Nothing, New List(Of String()), ds.Columns)}
        If Not String.IsNullOrEmpty(fields) Then c.Fields = fields.Split(","c).Select(Function(f) New String() {f.Trim(), f.Trim()}).ToList()
        Cursors(name) = c
        Return 0
    End Function

    Public Function OpenOverlayCursor(ByVal name As String, ByVal overlayIndex As Integer, ByVal fields As String, ByVal flags As Integer) As Integer
        Dim ds As Dataset = OverlayDataset(overlayIndex)
        Return OpenCursor(name, ds.Items.ToList(), ds, fields)
    End Function

    Public Function OpenListCursor(ByVal name As String, ByVal list As String, ByVal fields As String) As Integer
        Dim records As List(Of Item) = ListNamed(list).ToList()
        Return OpenCursor(name, records, ws.Datasets.FirstOrDefault(Function(d) records.Count > 0 AndAlso d.Items.Contains(records(0))), fields)
    End Function

    Public Function GetNumCursorFields(ByVal name As String) As Integer
        Return Cursors(name).Fields.Count
    End Function

    Public Function GetCursorFieldDescription(ByVal name As String, ByVal field As Integer) As String
        Dim c As CursorState = Cursors(name)
        If field = -1 Then Return String.Join(vbTab, c.Fields.Select(Function(f) f(0)))
        Return c.Fields(field)(0)
    End Function

    Private Shared Function FieldText(ByVal c As CursorState, ByVal field() As String, ByVal nullText As String) As String
        Dim v As Object = If(c.Records.Count = 0, Nothing, PropValue(c.Records(c.Position).Props, field(1)))
        Return If(v Is Nothing, nullText, ToStr(v))
    End Function

    Public Function GetCursorFieldStr(ByVal name As String, ByVal field As Integer) As String
        Dim c As CursorState = Cursors(name)
        Return FieldText(c, c.Fields(field), "")
    End Function

    Public Function GetCursorFieldValues(ByVal name As String, ByVal separator As String, ByVal nullText As String) As String
        Dim c As CursorState = Cursors(name)
        Return String.Join(separator, c.Fields.Select(Function(f) FieldText(c, f, nullText)))
    End Function

    Public Sub MoveCursorToBegin(ByVal name As String)
        Cursors(name).Position = 0
    End Sub

    Public Sub MoveCursorToEnd(ByVal name As String)
        Cursors(name).Position = Math.Max(0, Cursors(name).Records.Count - 1)
    End Sub

    ''' <summary>
    ''' Stops at either end and returns how far the cursor moved, with the sign of delta.
    ''' </summary>
    Public Function MoveCursor(ByVal name As String, ByVal delta As Integer) As Integer
        Dim c As CursorState = Cursors(name)
        Dim target As Integer = Math.Max(0, Math.Min(c.Records.Count - 1, c.Position + delta))
        Dim moved As Integer = target - c.Position
        c.Position = target
        Return moved
    End Function

    Public Sub OpenCursorItem(ByVal name As String)
        Dim c As CursorState = Cursors(name)
        If c.Records.Count > 0 Then Open(c.Records(c.Position))
    End Sub

End Class
