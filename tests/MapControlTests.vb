''' <summary>
''' Exercises the map wrapper end to end against the in-memory engine, each test inside a MapFixture
''' that is disposed when the test ends. Overlays come from the fixture's Towns and Roads helpers.
''' Towns holds three records, A, B and C, whose points span 10,10 to 70,80; B has a Pop of 250, C
''' of 50, and only A and B reach 100. Dialogs are answered with MapFixture.AnswerDialog before the
''' action that opens them. Results are checked through the wrapper's objects or read straight from
''' theMapControl.
''' </summary>
Public Class MapControlTests

    <Fact>
    Public Sub Licence_LevelIsNotGrantedAndServerIsSet()
        Using f As New MapFixture
            Dim output As New StringWriter
            Dim listener As New TextWriterTraceListener(output)
            Trace.Listeners.Add(listener)
            ' Whatever key and suffix are set, the engine's Level stays 0, so the wrapper is
            ' expected to report the request as failed in the trace output captured here.
            f.Map.LicenceKey = "ANY-KEY"
            f.Map.LicenceSuffix = "ANY-SUFFIX"
            f.Map.Level = BellenoSisMapControl.SISLevels.SIS_LEVEL_MODELLER
            Trace.Listeners.Remove(listener)
            Assert.Equal(BellenoSisMapControl.SISLevels.SIS_LEVEL_UNLICENSED, f.Map.Level)
            Assert.Contains("Requested SIS license failed", output.ToString())

            ' Host and port are stored as system properties (type 2), and the engine drops the
            ' trailing $ and & from the names. A port that is not a number is expected to throw
            ' FormatException.
            f.Map.setNetworkLicenceServer("licences.example:5093")
            Assert.Equal("licences.example", f.Map.theMapControl.GetStr(2, 0, "_SentinelRMSServerList$"))
            Assert.Equal(5093, f.Map.theMapControl.GetInt(2, 0, "_SentinelRMSServerPort&"))
            Assert.Throws(Of FormatException)(Sub() f.Map.setNetworkLicenceServer("licences.example:port"))
        End Using
    End Sub

    <Fact>
    Public Sub Workspace_SavedAndLoadedThroughTheDialog()
        Using f As New MapFixture
            f.Towns()
            Dim swd As String = Path.Combine(f.Folder, "work.swd")
            f.Map.saveSWD(swd)
            f.Map.removeOverlay(0)
            ' Loading a missing file must fail without replacing the workspace, so the overlay
            ' removed after saving stays gone and the count is still 0.
            Assert.NotEqual(0S, f.Map.LoadSWD(Path.Combine(f.Folder, "missing.swd")))
            Assert.Equal(0, f.Map.NumberOfOverlays)

            ' With no name, LoadSWD takes the file chosen in the answered dialog and restores the
            ' saved towns overlay with its three items, which the overlay list then shows again.
            MapFixture.AnswerDialog(swd)
            Assert.Equal(0S, f.Map.LoadSWD())
            Assert.Equal(New String() {"A", "B", "C"}, MapFixture.Names(f.Map.Overlays.Single().createList()))
            Assert.Equal("towns", f.Box.Items(0))
        End Using
    End Sub

    <Fact>
    Public Sub NewOverlays_ImportedAndAddedThroughTheDialog()
        Using f As New MapFixture
            Dim ov As BellenoSisOverlay = f.Towns()
            Assert.Equal("towns", ov.Name)
            ' Attribute keys follow the column order of the imported file's header line.
            Assert.Equal(New String() {"Name", "Pop", "X", "Y"}, ov.Attributes.Keys.ToArray())
            Assert.Equal(3, ov.createList().size)

            ' The overlay manager's add command imports the chosen file as a new last overlay, so
            ' roads follows towns at index 1.
            MapFixture.AnswerDialog(f.RoadsFile())
            f.Map.showOverlayManager()
            Assert.Equal("roads", f.Map.Overlays(1).Name)
        End Using
    End Sub

    <Fact>
    Public Sub Overlays_CountedFoundAndRemoved()
        Using f As New MapFixture
            f.Towns()
            f.Roads()
            Assert.Equal(2, f.Map.NumberOfOverlays)
            ' Names match in any case. Nothing, an empty name or an unknown name gives Nothing,
            ' and after a removal the remaining overlay's Index is renumbered to 0.
            Assert.Same(f.Map.Overlays(1), f.Map.FindOverlay("ROADS"))
            Assert.Null(f.Map.FindOverlay(Nothing))
            Assert.Null(f.Map.FindOverlay(""))
            Assert.Null(f.Map.FindOverlay("rivers"))
            f.Map.removeOverlay(0)
            Assert.Equal("roads", f.Map.Overlays.Single().Name)
            Assert.Equal(0, f.Map.FindOverlay("roads").Index)
        End Using
    End Sub

    <Fact>
    Public Sub Zoom_ToWindowsAndOverlays()
        Using f As New MapFixture
            Dim ov As BellenoSisOverlay = f.Towns()
            ' Four numbers give a window with z set to 0, while the string form carries all six
            ' values.
            f.Map.zoomWindow(1, 2, 3, 4)
            Assert.Equal("1,2,0,3,4,0", f.Map.theMapControl.GetViewExtent())
            f.Map.zoomWindow("5,6,0,7,8,0")
            Assert.Equal("5,6,0,7,8,0", f.Map.theMapControl.GetViewExtent())
            ' Zooming to an overlay uses its items' extent, 10,10 to 70,80 for towns. The overlay
            ' can be named in any case or passed as an object.
            f.Map.zoomOverlay("TOWNS")
            Assert.Equal("10,10,0,70,80,0", f.Map.theMapControl.GetViewExtent())
            f.Map.zoomWindow(0, 0, 1, 1)
            f.Map.zoomOverlay(ov)
            Assert.Equal("10,10,0,70,80,0", f.Map.theMapControl.GetViewExtent())
        End Using
    End Sub

    <Fact>
    Public Sub Zoom_BadExtentStringsThrow()
        Using f As New MapFixture
            ' Four numbers where six are read, and letters where numbers are parsed, are expected
            ' to escape as these exceptions.
            Assert.Throws(Of IndexOutOfRangeException)(Sub() f.Map.zoomWindow("1,2,0,3"))
            Assert.Throws(Of FormatException)(Sub() f.Map.zoomWindow("a,b,c,d,e,f"))
        End Using
    End Sub

    <Fact>
    Public Sub Locus_SelectsByTestModeAndGeometryTest()
        Using f As New MapFixture
            Dim ov As BellenoSisOverlay = f.Towns()
            ' Line L runs from 25,25 to 100,100, so its box only meets the rectangle 0,0 to 30,50,
            ' and the default test leaves it out along with C. When only the origin is tested, L's
            ' first point, 25,25, lies inside, so L joins A and B. Switching the geometry test to
            ' disjoint then keeps only C, the one town outside.
            ov.AddLine(New Double(,) {{25, 25, 0}, {100, 100, 0}})
            f.Map.Current.SetStr("Name", "L")
            f.Map.Current.Update()
            Dim locus As BellenoSisLocus = f.Map.createRectangleLocus("box", 0, 0, 30, 50)
            Assert.Equal(New String() {"A", "B"}, MapFixture.Names(ov.applyLocusIntoList(locus)))
            locus.testMode = BellenoSisLocus.eTestMode.SIS_GM_ORIGIN
            Assert.Equal(New String() {"A", "B", "L"}, MapFixture.Names(ov.applyLocusIntoList(locus)))
            locus.geometryTest = BellenoSisLocus.eGeometryTest.SIS_GT_DISJOINT
            Assert.Equal(New String() {"C"}, MapFixture.Names(ov.applyLocusIntoList(locus)))
        End Using
    End Sub

    <Fact>
    Public Sub PropertyFilter_FillsAList()
        Using f As New MapFixture
            Dim ov As BellenoSisOverlay = f.Towns()
            ' The value is unquoted, so Pop is compared as a number; C, at 50, fails.
            Dim filter As BellenoSisPropertyFilter = f.Map.createPropertyFilter("big", "Pop >= 100")
            Assert.Equal(New String() {"A", "B"}, MapFixture.Names(ov.applyFilterIntoList(filter)))
        End Using
    End Sub

    <Fact>
    Public Sub NamedList_ReadsAndOpensItems()
        Using f As New MapFixture
            Dim list As BellenoSisNamedList = f.Towns().createList()
            ' CreateList by name fills a new list with the three towns.
            Assert.Equal(3, f.Map.CreateList("towns_list").size)
            Assert.Equal(250, list(1, "Pop"))
            Assert.Equal("B", list.ItemStr(1, "Name"))
            Assert.Equal(70.0, list.ItemFlt(2, "X"))
            list.openItem(2)
            ' Opening item 2 makes it current, so the two _id values match; setCurrent(0) then
            ' switches the current item to A.
            Assert.Equal(list(2, "_id"), f.Map.Current.ID)
            list.setCurrent(0)
            Assert.Equal("A", f.Map.Current.Str("Name"))
            Assert.Equal("10,10,0,70,80,0", list.getExtents())
        End Using
    End Sub

    <Fact>
    Public Sub Cursor_WalksOverlayAndList()
        Using f As New MapFixture
            Dim ov As BellenoSisOverlay = f.Towns()
            Dim c As BellenoSisCursor = ov.Cursor
            ' With no fields named, the overlay cursor uses the dataset's columns as its fields,
            ' joined here by tabs.
            Assert.Equal("Name" & vbTab & "Pop" & vbTab & "X" & vbTab & "Y", c.getFields())
            Assert.True(c.bAtBeginning)
            c.GotoNext()
            Assert.Equal("B", c("Name"))
            c.GotoEnd()
            Assert.Equal("50", c.Data("Pop"))
            Assert.True(c.bAtEnd)
            ' Moves are clamped to the ends: from B, Move(5) stops at the last record and Move(-5)
            ' at the first.
            c.GotoPrevious()
            c.Move(5)
            Assert.True(c.bAtEnd)
            c.Move(-5)
            Assert.True(c.bAtBeginning)
            Assert.Equal("A", c("Name"))

            ' Naming fields replaces the schema columns. The list cursor keeps its own position at
            ' C, so opening list item 0 in between does not change which item openCurrentItem
            ' opens.
            Dim lc As BellenoSisCursor = ov.createList().Cursor("Name")
            Assert.Equal("Name", lc.getFields())
            lc.GotoEnd()
            ov.createList().openItem(0)
            lc.openCurrentItem()
            Assert.Equal("C", f.Map.Current.Str("Name"))
            Assert.Equal("Pop", ov.Cursor("Pop").getFields())
        End Using
    End Sub

    <Fact>
    Public Sub OverlayEditing_AddsItemsToTheOverlayMadeCurrent()
        Using f As New MapFixture
            Dim ov As BellenoSisOverlay = f.Towns()
            ' Adding to ov makes it the current overlay again, so every add below goes to towns,
            ' and roads keeps its single item.
            f.Roads().Current = True
            ov.AddPoint(1, 2, 0)
            Assert.True(ov.Current)
            ov.AddPoint(New Double() {3, 4, 0})
            ov.AddLine(New Double(,) {{0, 0, 0}, {5, 5, 0}})
            ov.addPolygon(New Double(,) {{0, 0, 0}, {4, 0, 0}, {4, 4, 0}})
            Dim list As BellenoSisNamedList = ov.createList()
            ' The three towns and the two added points have dimension 0, the line has 1 and the
            ' polygon 2.
            Assert.Equal(New Integer() {0, 0, 0, 0, 0, 1, 2}, Enumerable.Range(0, list.size).Select(Function(i) list(i, "_dimension")))
            Assert.Equal(1, f.Map.Overlays(1).createList().size)

            ov.Status = BellenoSisOverlay.OverlayStatus.SIS_VISIBLE
            ov.Name = "places"
            Assert.Equal(BellenoSisOverlay.OverlayStatus.SIS_VISIBLE, f.Map.FindOverlay("places").Status)
            ' Attribute lookup by name is case-sensitive here, unlike property names in the
            ' engine.
            Assert.True(ov("Pop"))
            Assert.False(ov("pop"))
            Assert.Equal("Pop", ov.Attributes("Pop"))
        End Using
    End Sub

    <Fact>
    Public Sub CurrentItem_GeometryAndPropertiesAreWrittenAndRead()
        Using f As New MapFixture
            Dim ov As BellenoSisOverlay = f.Towns()
            ' The three-point polygon is stored closed, with its first point repeated, so its ring
            ' holds 4 points.
            ov.addPolygon(New Double(,) {{0, 0, 0}, {4, 0, 0}, {4, 4, 0}})
            Dim cur As BellenoSisCurrentItem = f.Map.Current
            Assert.Equal(BellenoSisMapControl.GeometryTypes.SIS_GEOMETRY_POLYGON, cur.Dimension)
            Assert.True(cur.Closed)
            Dim poly As BellenoSisPolygon = cur.GeomPoly
            Assert.Equal(4, poly.lineStrings(0).size)

            cur(0) = New BellenoSisLineString(New Double(,) {{0, 0, 0}, {8, 0, 0}, {8, 8, 0}, {0, 8, 0}, {0, 0, 0}})
            Assert.Equal(5, f.Map.theMapControl.GetGeomNumPt(0))
            Assert.Equal(8.0, cur.GeomPt(0, 2).y)
            cur.GeomPoly = poly
            Assert.Equal(poly.lineStrings(0).toString(), cur(0).toString())
            ' Only ring 0 exists, so setting ring 1 may fail; whatever happens, the existing ring
            ' must be left as it was.
            Record.Exception(Sub() cur(1) = New BellenoSisLineString(New Double(,) {{1, 1, 0}, {2, 2, 0}}))
            Assert.Equal(poly.lineStrings(0).toString(), cur(0).toString())
            cur.GeomPt(0, 1) = New bellenoSisPoint(9, 1, 0)

            cur.SetFlt("width", 1234567.89)
            Assert.Equal(1234567.89, cur.GetFlt("width"))
            cur.Flt("depth") = 2.5
            cur.SetInt("lanes", 3)
            cur.Int("lanes") += 1
            cur.SetStr("label", "Square")
            ' The engine drops the $ suffix from the stored name, so GetStr finds the value under
            ' owner.
            cur.setProperty("owner$", "council")
            ' After Update, reopening the last list item reads the edits back from the stored
            ' item, including lanes raised to 4 and the point moved to x 9.
            cur.Update()
            Dim list As BellenoSisNamedList = ov.createList()
            list.openItem(list.size - 1)
            Assert.Equal(cur.ID, list(list.size - 1, "_id"))
            Assert.Equal(2.5, cur.Flt("depth"))
            Assert.Equal(4, cur.GetInt("lanes"))
            Assert.Equal("Square", cur.Str("label"))
            Assert.Equal("council", cur.GetStr("owner"))
            Assert.Equal(9.0, cur.GeomPt(0, 1).x)
        End Using
    End Sub

    <Fact>
    Public Sub GeometryValues_ConvertToObjectsAndText()
        Dim ls As New BellenoSisLineString(New Double(,) {{1, 2, 3}, {4, 5, 6}})
        Assert.Equal(2, ls.size)
        Assert.Equal(New Object() {4.0, 5.0, 6.0}, ls.asObject()(1))
        Dim poly As New BellenoSisPolygon(0)
        poly.lineStrings(0) = ls
        Assert.Equal(New Object() {1.0, 2.0, 3.0}, poly.asObject()(0)(0))
        ' Each point of a line string is written in brackets followed by a comma, the last one
        ' included; a single point is written without brackets.
        Assert.Equal("[1,2,3],[4,5,6],", ls.toString())
        Assert.Equal("7,8,9", New bellenoSisPoint(New Double() {7, 8, 9}).toString())
    End Sub
End Class
