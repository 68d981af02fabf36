''' <summary>
''' Represents one overlay by its index, reading and writing overlay properties through the Int and
''' Str accessors with names from OverlayPropertyStrings. The constructor copies the overlay's
''' schema column descriptions and formulas into Attributes once, so Attributes does not follow
''' later schema changes. The drawing methods first make this overlay the window's default overlay
''' through Current, then build geometry with CreatePoint or MoveTo/LineTo and commit it with
''' UpdateItem. The list methods scan the overlay into named lists whose names are built from the
''' overlay name and return them as BellenoSisNamedList wrappers.
''' </summary>
Public Class BellenoSisOverlay : Inherits BellenoSisBaseClass
    ''' <summary>
    ''' Each overlay constructed overwrites the shared "tmpSchema", so the columns are read straight
    ''' away.
    ''' </summary>
    Protected Friend Sub New(ByVal theSIS As AxSisLib.AxSis, ByVal Index As Integer)
        MyBase.New(theSIS)
        ItemIndex = Index
        ItemType = BellenoSisMapControl.Property_Object_Types.SIS_OT_OVERLAY

        'load overlay schema and get attributes 
        SIS.GetOverlaySchema(Index, "tmpSchema")
        ' Loading the copied schema is what makes the SIS_OT_SCHEMA and SIS_OT_SCHEMACOLUMN reads
        ' below refer to this overlay's columns.
        SIS.LoadSchema("tmpSchema")

        Dim columns As Integer = SIS.GetInt(BellenoSisMapControl.Property_Object_Types.SIS_OT_SCHEMA, 0, "_nColumns&")
        Dim i As Integer
        For i = 0 To columns - 1
            Dim formula As String = SIS.GetStr(BellenoSisMapControl.Property_Object_Types.SIS_OT_SCHEMACOLUMN, i, "_formula$")
            Dim name As String = SIS.GetStr(BellenoSisMapControl.Property_Object_Types.SIS_OT_SCHEMACOLUMN, i, "_description$")
            ' Keys are descriptions and values are formulas; Dictionary.Add throws
            ' ArgumentException if two columns share a description.
            Attributes.Add(name, formula)
        Next
    End Sub
    ''' <summary>
    ''' VB runs this initializer after MyBase.New and before the rest of the constructor body, so
    ''' the dictionary already exists when the loop fills it.
    ''' </summary>
    Public Attributes As New Dictionary(Of String, String)

    ''' <summary>
    ''' As the default property, overlay("name") reports whether a column has that description,
    ''' matching case exactly.
    ''' </summary>
    Default Public ReadOnly Property hasAttribute(ByVal name As String) As Boolean
        Get
            Return Attributes.ContainsKey(name)
        End Get
    End Property
    Public ReadOnly Property Cursor(Optional ByVal fields As String = Nothing, Optional ByVal ForwardsOnly As Boolean = False) As BellenoSisCursor
        Get
            Return New BellenoSisCursor(SIS, Me, fields, ForwardsOnly)
        End Get
    End Property

    ''' <summary>
    ''' The setter ignores Value, so any assignment makes this overlay the window's default overlay;
    ''' the getter compares that default index with ItemIndex.
    ''' </summary>
    Public Property Current() As Boolean
        Set(ByVal Value As Boolean)
            SetInt(BellenoSisMapControl.Property_Object_Types.SIS_OT_WINDOW, 0, "_nDefaultOverlay&", ItemIndex)
        End Set
        Get
            Return ItemIndex = GetInt(BellenoSisMapControl.Property_Object_Types.SIS_OT_WINDOW, 0, "_nDefaultOverlay&")
        End Get
    End Property

    ''' <summary>
    ''' Stored by number through "_status&amp;": INVISIBLE 0, VISIBLE 1, HITTABLE 2, EDITABLE 3.
    ''' </summary>
    Public Enum OverlayStatus
        SIS_INVISIBLE
        SIS_VISIBLE
        SIS_HITTABLE
        SIS_EDITABLE
    End Enum

    Public Property Status() As OverlayStatus
        Set(ByVal Value As OverlayStatus)
            Int(OverlayPropertyStrings.Status) = Value
        End Set
        Get
            Return Int(OverlayPropertyStrings.Status)
        End Get
    End Property

    Public Property Name() As String
        Set(ByVal Value As String)
            Str(OverlayPropertyStrings.Name) = Value
        End Set
        Get
            Return Str(OverlayPropertyStrings.Name)
        End Get
    End Property


    ''' <summary>
    ''' Fixed at construction and not renumbered when overlays before it are removed.
    ''' </summary>
    Public ReadOnly Property Index() As Integer
        Get
            Return ItemIndex
        End Get
    End Property

    Public Sub AddPoint(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)

        ' New items are created in the default overlay, so this overlay is made the default first.
        If Current = False Then Current = True
        SIS.CreatePoint(X, Y, Z, "", 0, 1)
        SIS.UpdateItem()

    End Sub
    Public Sub addPolygon(ByVal ptlist As Double(,))
        'add a polygon  item to the overlay. Close the polygon if not closed.
        'if polygons is closed then polygons remains closed
        If Current = False Then Current = True

        SIS.MoveTo(ptlist(0, 0), ptlist(0, 1), ptlist(0, 2))
        ' Length counts every element, so with three columns per row, 4 points give 12/3 - 1 = 3,
        ' the last row index.
        Dim n As Integer = ptlist.Length / 3 - 1
        ' A single point gets two extra vertices 0.01 away so the area has three corners: (10,20)
        ' becomes (10,20), (10.01,20), (10.01,20.01).
        If n = 0 Then
            SIS.LineTo(ptlist(0, 0) + 0.01, ptlist(0, 1), ptlist(0, 2))
            SIS.LineTo(ptlist(0, 0) + 0.01, ptlist(0, 1) + 0.01, ptlist(0, 2))
        ElseIf n = 1 Then
            SIS.LineTo(ptlist(1, 0), ptlist(1, 1), ptlist(1, 2))
            SIS.LineTo(ptlist(0, 0) + 0.01, ptlist(0, 1) + 0.01, ptlist(0, 2))
        Else
            For i As Integer = 1 To n
                SIS.LineTo(ptlist(i, 0), ptlist(i, 1), ptlist(i, 2))
            Next
        End If
        SIS.StoreAsArea()
        SIS.UpdateItem()

    End Sub

    Public Sub AddLine(ByVal ptlist As Double(,))
        'add a line item to the overlay.
        If Current = False Then Current = True

        SIS.MoveTo(ptlist(0, 0), ptlist(0, 1), ptlist(0, 2))
        Dim n As Integer = ptlist.Length / 3 - 1
        ' A single point gets a second vertex 0.01 away in x and y, so the line has two vertices.
        If n = 0 Then
            SIS.LineTo(ptlist(0, 0) + 0.01, ptlist(0, 1) + 0.01, ptlist(0, 2))
        Else
            For i As Integer = 1 To n
                SIS.LineTo(ptlist(i, 0), ptlist(i, 1), ptlist(i, 2))
            Next
        End If
        ' StoreAsLine is called inside Trace.WriteLine, so its return value is traced as well as
        ' storing the line.
        Trace.WriteLine(SIS.StoreAsLine)
        SIS.UpdateItem()

    End Sub

    ''' <summary>
    ''' pt must hold at least three elements, taken as x, y and z.
    ''' </summary>
    Public Sub AddPoint(ByVal pt() As Double)

        If Not Current Then Current = True
        SIS.CreatePoint(pt(0), pt(1), pt(2), "", 0, 1)
        SIS.UpdateItem()

    End Sub

    Public Function createList() As BellenoSisNamedList
        'create a list of all objects in the overlay and return a new NamedList for accessing data
        SIS.CreateListFromOverlay(Index, Name + "_list")
        Return New BellenoSisNamedList(SIS, Name + "_list")
    End Function
    Public Function applyFilterIntoList(ByVal filter As BellenoSisPropertyFilter) As BellenoSisNamedList
        ' For overlay "Roads" and filter "Wide" the list is "Roads_Wide_list"; the filter name
        ' fills the filter argument and the locus argument is left empty.
        SIS.ScanOverlay(Name + "_" + filter.name + "_list", ItemIndex, filter.name, "")
        Return New BellenoSisNamedList(SIS, Name + "_" + filter.name + "_list")
    End Function

    Public Function applyLocusIntoList(ByVal locus As BellenoSisLocus) As BellenoSisNamedList
        ' Same naming as the filter version, with the locus name passed in the locus argument and
        ' the filter argument left empty.
        SIS.ScanOverlay(Name + "_" + locus.name + "_list", ItemIndex, "", locus.name)
        Return New BellenoSisNamedList(SIS, Name + "_" + locus.name + "_list")

    End Function

    ''' <summary>
    ''' Property names used with the overlay accessors: Name is read through Str and ends in "$",
    ''' Status through Int and ends in "&amp;", matching the "$" and "&amp;" suffixes used with
    ''' GetStr and GetInt elsewhere in this code.
    ''' </summary>
    Private Class OverlayPropertyStrings
        Public Const Attributes As String = "_attributes$"
        Public Const Brush As String = "_brush$"
        Public Const Brush_override As String = "_bBrushOverride&"
        Public Const Colour As String = "_colour$"
        Public Const Colour_override As String = "_bColourOverride&"
        Public Const Dataset As String = "_nDataset&"
        Public Const External As String = "_bExternal&"
        Public Const Font As String = "_font$"
        Public Const Font_override As String = "_bFontOverride&"
        Public Const Icon As String = "_nIcon&"
        Public Const Maximum_scale As String = "_scalemax#"
        Public Const Minimum_scale As String = "_scalemin#"
        Public Const Name As String = "_name$"
        Public Const Notes As String = "_notes$" '(W/O)
        Public Const Number_of_themes As String = "_nTheme&"
        Public Const Pen As String = "_pen$"
        Public Const Pen_override As String = "_bPenOverride&"
        Public Const Scale As String = "_scale#"
        Public Const Scale_override As String = "_bScaleOverride&"
        Public Const Shape As String = "_shape$"
        Public Const Shape_override As String = "_bShapeOverride&"
        Public Const Sprites As String = "_bSprites&"
        Public Const Status As String = "_status&"
        Public Const Theme_titles As String = "_themes$"
    End Class
End Class
