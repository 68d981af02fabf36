''' <summary>
''' Reads and edits the item the AxSis control currently has open, always as object type
''' SIS_OT_CURITEM with index 0. Geometry is exposed in three layers: GeomPoly walks each geometry
''' index through GeomString, which walks each point through GeomPt, and GeomPt converts between the
''' control's position value and a bellenoSisPoint. Writes go down the same path, and every point
''' written calls UpdateItem, so replacing a line of n points commits n updates. Scalar properties
''' such as ID and Closed go through the base class's suffixed wrappers.
''' </summary>
Public Class BellenoSisCurrentItem
    Inherits BellenoSisBaseClass

    Public ReadOnly Property Closed As Boolean
        Get
            ' The engine keeps the flag as 1 or 0, so any nonzero value is closed.
            Return GetInt("_closed&") <> 0
        End Get
    End Property

    Public Property GeomPoly As BellenoSisPolygon
        Get
            Dim numGeom As Integer
            numGeom = SIS.GetNumGeom
            ' The polygon is built with numGeom - 1 and then filled at indexes 0 to numGeom - 1,
            ' one line string per geometry of the item.
            Dim poly As New BellenoSisPolygon(numGeom - 1)
            For i As Integer = 0 To numGeom - 1
                poly.lineStrings(i) = Me.GeomString(i)
            Next
            Return poly
        End Get
        Set(ByVal newGeomPoly As BellenoSisPolygon)
            ' Only geometry indexes present in the new polygon are written, and any extra
            ' geometries already on the item are left as they were.
            For lngGeom = 0 To newGeomPoly.lineStrings.Length - 1
                Me.GeomString(lngGeom) = newGeomPoly.lineStrings(lngGeom)
            Next
        End Set
    End Property

    Default Public Property GeomString(ByVal nGeom As Long) As BellenoSisLineString
        Get
            Dim sizeLS As Integer
            Dim pts As BellenoSisLineString
            sizeLS = SIS.GetGeomNumPt(nGeom)
            ' BellenoSisLineString(n) holds n + 1 points, so passing sizeLS - 1 gives exactly
            ' sizeLS slots, e.g. 4 slots for a 4-point geometry.
            pts = New BellenoSisLineString(sizeLS - 1)
            For lngPt = 0 To sizeLS - 1
                pts.pts(lngPt) = Me.GeomPt(nGeom, lngPt)
            Next
            Return pts
        End Get
        Set(ByVal lineString As BellenoSisLineString)
            Dim loc As Integer
            Dim PLArray As Object() = lineString.asObject
            Dim numPtsInGeom As Integer
            numPtsInGeom = SIS.GetGeomNumPt(nGeom)

            ' Pads the geometry by inserting (0,0,0) points at index 0 until it has at least as
            ' many points as the new line, e.g. 3 existing and 5 new inserts 2.
            Do Until lineString.size <= numPtsInGeom
                SIS.InsertGeomPt(nGeom, 0, 0, 0, 0)
                numPtsInGeom += 1
            Loop

            ' Re-reads the count, then removes points from index 0 until the geometry has no more
            ' than the new line, e.g. 5 existing and 3 new deletes 2; after both loops the counts
            ' match, so every index written below exists.
            numPtsInGeom = SIS.GetGeomNumPt(nGeom)
            Do Until lineString.size >= numPtsInGeom
                SIS.DeleteGeomPt(nGeom, 0)
                numPtsInGeom -= 1
            Loop

            For loc = 0 To PLArray.Length - 1
                ' Each point is rebuilt as x, y, z from its asObject form, and every assignment
                ' commits through the UpdateItem call in GeomPt.
                Me.GeomPt(nGeom, loc) = New bellenoSisPoint(PLArray(loc)(0), PLArray(loc)(1), PLArray(loc)(2))
            Next

        End Set
    End Property

    Public Property GeomPt(ByVal nGeom As Long, ByVal nPt As Long) As bellenoSisPoint
        Get
            Dim pt As New bellenoSisPoint
            ' SplitPos writes the coordinates of the position returned for point nPt of geometry
            ' nGeom into pt's x, y and z.
            SIS.SplitPos(pt.x, pt.y, pt.z, SIS.GetGeomPt(nGeom, nPt))
            Return pt
        End Get
        Set(ByVal value As bellenoSisPoint)
            SIS.SetGeomPt(nGeom, nPt, value.x, value.y, value.z)
            SIS.UpdateItem()
        End Set
    End Property

    Public ReadOnly Property Dimension As BellenoSisMapControl.GeometryTypes
        Get
            ' The integer from the control is returned as a GeometryTypes value with no check that
            ' it is a defined member.
            Return GetInt("_dimension&")
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return GetInt("_id&")
        End Get
    End Property

    Protected Friend Sub New(ByVal theSis As AxSisLib.AxSis)
        MyBase.New(theSis)
        ItemType = BellenoSisMapControl.Property_Object_Types.SIS_OT_CURITEM
        ItemIndex = 0 'There is only one current item at a time
    End Sub

    Public Sub Update()
        SIS.UpdateItem()
    End Sub

    Private Sub SetNumberOfVerticies(ByVal iNewNumOfVerticies As Integer)
        ' Places the current item in a temporary named list, cleans its lines with a 0.0001
        ' tolerance and reopens it from that list before the points of geometry 0 are counted.
        SIS.EmptyList("tmpNamedListForGeom")
        SIS.AddToList("tmpNamedListForGeom")
        SIS.CleanLines("tmpNamedListForGeom", 0.0001, 0)
        SIS.OpenList("tmpNamedListForGeom", 0)
        If SIS.GetGeomNumPt(0) > iNewNumOfVerticies Then
            For I As Integer = SIS.GetGeomNumPt(0) To iNewNumOfVerticies Step -1
                SIS.SetGeomPt(0, I - 1, 0, 0, 0)
            Next
            Me.Update()
            SIS.EmptyList("tmpNamedListForGeom")
            SIS.AddToList("tmpNamedListForGeom")
            SIS.CleanLines("tmpNamedListForGeom", 0.0001, 0)
            SIS.OpenList("tmpNamedListForGeom", 0)
        End If
        ' Grows geometry 0 one point at a time, inserting at index 0 and updating after each
        ' insert, until it has iNewNumOfVerticies points.
        While iNewNumOfVerticies > SIS.GetGeomNumPt(0)
            SIS.InsertGeomPt(0, 0.1, 0, 0, 0)
            Me.Update()
        End While

        For lngGeom As Integer = 0 To SIS.GetGeomNumPt(0) - 1
        Next
    End Sub

    Public Sub setProperty(ByVal propertyName As String, ByVal value As Object)
        ' Each public wrapper pins the base call to SIS_OT_CURITEM and index 0, the same values
        ' the constructor stores.
        MyBase.setProperty(BellenoSisMapControl.Property_Object_Types.SIS_OT_CURITEM, 0, propertyName, value)
    End Sub
    Public Function GetFlt(ByVal Name As String) As Double
        Return MyBase.GetFlt(BellenoSisMapControl.Property_Object_Types.SIS_OT_CURITEM, 0, Name)
    End Function
    Public Sub SetFlt(ByVal Name As String, ByVal Value As Double)
        MyBase.SetFlt(BellenoSisMapControl.Property_Object_Types.SIS_OT_CURITEM, 0, Name, Value)
    End Sub
    Public Function GetInt(ByVal Name As String) As Integer
        Return MyBase.GetInt(BellenoSisMapControl.Property_Object_Types.SIS_OT_CURITEM, 0, Name)
    End Function
    Public Sub SetInt(ByVal Name As String, ByVal Value As Integer)
        MyBase.SetInt(BellenoSisMapControl.Property_Object_Types.SIS_OT_CURITEM, 0, Name, Value)
    End Sub

    Public Function GetStr(ByVal Name As String) As String
        Return MyBase.GetStr(BellenoSisMapControl.Property_Object_Types.SIS_OT_CURITEM, 0, Name)
    End Function

    Public Sub SetStr(ByVal Name As String, ByVal Value As String)
        MyBase.SetStr(BellenoSisMapControl.Property_Object_Types.SIS_OT_CURITEM, 0, Name, Value)
    End Sub
End Class
