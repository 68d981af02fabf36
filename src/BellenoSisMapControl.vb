' Wraps an AxSis map control, reaching licence, level and overlay count through its generic
' GetInt/SetInt calls, which take an object type, an index and a property name. Overlays is a
' cached list of wrapper objects. updateOverlayList rebuilds it, and is called by removeOverlay,
' showOverlayManager, LoadSWD and ImportDatabase; each rebuild also refreshes the attached
' OverlayControl. FindOverlay and zoomOverlay(name) search only that cache, so they reflect
' overlay changes made through these methods. MouseTrack events drive a small drag state machine
' kept in one dragHandler: a left drag zooms to the dragged rectangle and a right drag pans.
' Factory methods pass this same control to the locus, filter and named list wrappers they create.
Partial Public Class BellenoSisMapControl
    ''' <summary>
    ''' Values are converted to and from sis.Level by number (UNLICENSED 0 through VIEWER 3), so the
    ''' member order must stay as it is.
    ''' </summary>
    Public Enum SISLevels
        SIS_LEVEL_UNLICENSED
        SIS_LEVEL_MANAGER
        SIS_LEVEL_MODELLER
        SIS_LEVEL_VIEWER

    End Enum

    ''' <summary>
    ''' SIS_OT_WINDOW is pinned to 4, so 3 is skipped and later members count on from it
    ''' (SIS_OT_OVERLAY is 5, SIS_OT_THEMECOMPONENT is 14); these numbers are passed straight to the
    ''' control, so members must not be reordered.
    ''' </summary>
    Public Enum Property_Object_Types
        SIS_OT_CURITEM
        SIS_OT_DEFITEM
        SIS_OT_SYSTEM
        SIS_OT_WINDOW = 4
        SIS_OT_OVERLAY
        SIS_OT_DATASET
        SIS_OT_OPTION
        SIS_OT_NOL
        SIS_OT_PRINTER
        SIS_OT_FTABLE
        SIS_OT_SCHEMA
        SIS_OT_SCHEMACOLUMN
        SIS_OT_THEME
        SIS_OT_THEMECOMPONENT
    End Enum

    Public Enum GeometryTypes
        SIS_GEOMETRY_POINT
        SIS_GEOMETRY_LINESTRING
        SIS_GEOMETRY_POLYGON
    End Enum

    ''' <summary>
    ''' Position in this list equals the overlay index used to build each entry, because
    ''' updateOverlayList adds them in index order from 0.
    ''' </summary>
    Public Overlays As List(Of BellenoSisOverlay)
    Public Current As BellenoSisCurrentItem

    Public Property LicenceKey() As String
        Get
            Return sis.LicenceKey
        End Get
        Set(ByVal value As String)
            sis.LicenceKey = value
        End Set
    End Property
    ''' <summary>
    ''' Declared without a type, so it is Object and whatever is assigned is handed directly to
    ''' sis.LicenceSuffix.
    ''' </summary>
    Public Property LicenceSuffix
        Get
            Return sis.LicenceSuffix
        End Get
        Set(ByVal value)
            sis.LicenceSuffix = value
        End Set
    End Property


    Public ReadOnly Property theMapControl() As AxSisLib.AxSis
        Get
            Return sis
        End Get
    End Property
    Private _OverlayControl As BellenoSisOverlayControl
    ''' <summary>
    ''' The setter links the overlay control back to this map through ParentControl;
    ''' updateOverlayList later calls its UpdateOverlaySettings. Assigning Nothing only detaches it
    ''' here.
    ''' </summary>
    Public Property OverlayControl() As BellenoSisOverlayControl
        Set(ByVal value As BellenoSisOverlayControl)
            _OverlayControl = value
            If Not _OverlayControl Is Nothing Then
                _OverlayControl.ParentControl = Me
            End If
        End Set
        Get
            Return _OverlayControl
        End Get
    End Property


    ''' <summary>
    ''' After the rebuild, later overlays move down one position in Overlays, and wrapper objects
    ''' kept from before still carry their old Index.
    ''' </summary>
    Public Sub removeOverlay(ByVal index As Integer)
        sis.RemoveOverlay(index)
        updateOverlayList()
    End Sub

    Public Property Level() As SISLevels
        Get
            Return sis.Level
        End Get
        Set(ByVal value As SISLevels)
            sis.Level() = value
            ' The control may refuse the level; that case only writes a debug message and raises
            ' nothing, so callers must read Level back to learn what was granted.
            If sis.Level() <> value Then
                Debug.WriteLine("Requested SIS license failed")
            End If
        End Set
    End Property


    Public ReadOnly Property NumberOfOverlays() As Integer
        Get
            ' updateOverlayList uses this count as the upper bound of its rebuild loop.
            Return sis.GetInt(Property_Object_Types.SIS_OT_WINDOW, 0, "_nOverlay&")
        End Get
    End Property


    ''' <summary>
    ''' InitializeComponent must run first because it creates sis; TrackMouse is switched on so that
    ''' MouseTrack events reach the drag handling below.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        sis.LicenceKey = "YOUR-LICENCE-KEY"
        sis.LicenceSuffix = "YOUR-LICENCE-SUFFIX"

        sis.TrackMouse = True
        Overlays = New List(Of BellenoSisOverlay)
        Current = New BellenoSisCurrentItem(sis)
    End Sub

    ''' <summary>
    ''' The text is split on ":", so "server:5093" sets the server list to "server" and the port to
    ''' 5093, while text with no colon sets only the server list; a non-numeric port makes
    ''' Int32.Parse throw FormatException.
    ''' </summary>
    Public Sub setNetworkLicenceServer(ByVal ip As String)
        'Set network license server info

        Dim ss() As String = ip.Split(":")
        Dim r As Integer
        r = sis.SetStr(Property_Object_Types.SIS_OT_SYSTEM, 0, "_SentinelRMSServerList$", ss(0))
        If ss.Length > 1 Then
            r = sis.SetInt(Property_Object_Types.SIS_OT_SYSTEM, 0, "_SentinelRMSServerPort&", Int32.Parse(ss(1)))
        End If

    End Sub

    ''' <summary>
    ''' Does nothing when FindOverlay finds no overlay with that name, compared without regard to
    ''' case.
    ''' </summary>
    Public Sub zoomOverlay(ByVal name As String)
        Dim OV As BellenoSisOverlay = FindOverlay(name)
        If Not OV Is Nothing Then
            zoomOverlay(OV)
        End If
    End Sub


    Public Sub zoomOverlay(ByVal overlay As BellenoSisOverlay)
        ' Reads which dataset the overlay shows, then zooms to that dataset's extent.
        Dim i As Integer = sis.GetInt(Property_Object_Types.SIS_OT_OVERLAY, overlay.Index, "_nDataset&")
        ' The extent comes back as text and zoomWindow(String) parses it.
        Dim ext As String = sis.GetDatasetExtent(i)

        zoomWindow(ext)
    End Sub

    ''' <summary>
    ''' The extent is x1,y1,z1,x2,y2,z2 and fields 0, 1, 3 and 4 are used. Fewer than five fields
    ''' throw IndexOutOfRangeException, and a field that is not numeric throws FormatException.
    ''' </summary>
    Public Sub zoomWindow(ByVal sExtents As String)
        'convert extent string to doubles and use the double version of zoomWindow
        Dim es() As String = sExtents.Split(",")
        ' For "1,2,0,5,6,0" this zooms to x1=1, y1=2, x2=5, y2=6, skipping the two z fields.
        zoomWindow(Double.Parse(es(0)), Double.Parse(es(1)), Double.Parse(es(3)), Double.Parse(es(4)))

    End Sub

    Public Sub zoomWindow(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        'Zoom window without changing tilt or azimuth
        sis.SetViewExtent(x1, y1, 0, x2, y2, 0)
    End Sub

    Public Sub showOverlayManager()
        ' The command may add overlays, so the cached list is rebuilt afterwards.
        sis.DoCommand("AComAddOverlay")
        updateOverlayList()
    End Sub

    Public Sub saveSWD(ByVal fileName As String)
        sis.SaveSwd(fileName)
    End Sub

    ''' <summary>
    ''' Declared without a return type, so callers receive the rectangle locus as Object.
    ''' </summary>
    Public Function createRectangleLocus(ByVal name As String, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        'Return a new rectangular locus test object
        Return New BellenoSisRectangleLocus(sis, name, x1, y1, x2, y2)
    End Function

    Public Function createPropertyFilter(ByVal name As String, ByVal formula As String) As BellenoSisPropertyFilter
        Return New BellenoSisPropertyFilter(sis, name, formula)
    End Function

    ''' <summary>
    ''' Holds drag state across MouseTrack events, because each event sees only a single mouse
    ''' position.
    ''' </summary>
    Private drag As New dragHandler

    ''' <summary>
    ''' Button state is read from the form's MouseButtons property rather than the event: the first
    ''' event with a button down starts a drag, and the first event with no buttons down ends it.
    ''' </summary>
    Private Sub sis_MouseTrack(ByVal sender As Object, ByVal e As AxSisLib._DSisEvents_MouseTrackEvent) Handles sis.MouseTrack

        If drag.bDrag Then
            'dragging
            If MouseButtons = MouseButtons.None Then
                drag.bDrag = False
                If drag.button = MouseButtons.Left Then
                    'drag zoom
                    If Math.Abs(e.x - drag.startDragX) > 5 Or Math.Abs(e.y - drag.startDragY) > 5 Then
                        sis.SetViewExtent(e.x, e.y, 0, drag.startDragX, drag.startDragY, 0)
                    End If
                ElseIf drag.button = MouseButtons.Right Then
                    'pan
                    Dim x1, x2, y1, y2, PanX, panY As Double
                    ' SplitExtent fills x1, y1, x2 and y2 with the current view extent.
                    sis.SplitExtent(x1, y1, 0, x2, y2, 0, sis.GetViewExtent())
                    ' The offset is start minus release, so a drag from x=50 to x=40 shifts the
                    ' extent by +10.
                    PanX = drag.startDragX - e.x
                    panY = drag.startDragY - e.y
                    sis.SetViewExtent(x1 + PanX, y1 + panY, 0, x2 + PanX, y2 + panY, 0)
                End If
                sis.SetInt(Property_Object_Types.SIS_OT_WINDOW, 0, "_bPopupMenu&", 1)
                drag.button = MouseButtons.None
            End If
        Else
            ' With both buttons down the value is Left combined with Right, which equals neither,
            ' so no drag starts.
            If MouseButtons = MouseButtons.Left Or MouseButtons = MouseButtons.Right Then
                drag.bDrag = True
                drag.startDragX = e.x
                drag.startDragY = e.y
                drag.button = MouseButtons
                ' The popup menu is suppressed from drag start so that releasing a right-button
                ' drag does not open it, and allowed again when either drag ends.
                sis.SetInt(Property_Object_Types.SIS_OT_WINDOW, 0, "_bPopupMenu&", 0)
                drag.lastClick = Now
            End If
        End If
    End Sub
    Private Sub BellenoSisMapControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub


    Private Sub sis_AppCommand(ByVal sender As Object, ByVal e As AxSisLib._DSisEvents_AppCommandEvent) Handles sis.AppCommand

    End Sub

    Public Class dragHandler
        Public bDrag As Boolean = False
        Public startDragX As Double = 0
        Public startDragY As Double = 0
        Public button As Long
        Public lastClick As DateTime
    End Class

    ''' <summary>
    ''' Names are compared after ToUpper, so the match ignores case; if names repeat, the first
    ''' overlay in list order wins, and Nothing is returned for null, empty or unmatched names.
    ''' </summary>
    Public Function FindOverlay(ByVal Name As String) As BellenoSisOverlay
        'Find an overlay object for an overlay name
        If Name Is Nothing Then
            Return Nothing
        End If
        If Name.Length = 0 Then
            Return Nothing
        End If
        For Each ov As BellenoSisOverlay In Overlays
            If ov.Name.ToUpper = Name.ToUpper Then
                Return ov
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' An empty file name opens a file dialog limited to .swd files; the result of sis.LoadSwd is
    ''' returned and the overlay list is rebuilt in every case.
    ''' </summary>
    Public Function LoadSWD(Optional ByVal sFile As String = "") As Short
        If sFile.Length = 0 Then
            Dim ofd As New OpenFileDialog
            ofd.Filter = "SWD Files|*.swd"
            If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
                sFile = ofd.FileName
            End If
        End If
        LoadSWD = sis.LoadSwd(sFile)
        updateOverlayList()
    End Function


    ''' <summary>
    ''' Each new BellenoSisOverlay reads its overlay's schema in its constructor, so a rebuild costs
    ''' one schema load per overlay; each index and name is traced as "i,name".
    ''' </summary>
    Private Sub updateOverlayList()
        Overlays.Clear()
        Dim i As Integer
        For i = 0 To NumberOfOverlays - 1
            Dim ov As New BellenoSisOverlay(sis, i)
            Trace.WriteLine(i.ToString + "," + ov.Name)
            Overlays.Add(ov)
        Next
        If Not _OverlayControl Is Nothing Then
            _OverlayControl.UpdateOverlaySettings()
        End If
    End Sub

    ''' <summary>
    ''' The current count is passed as the target position and the same position is read back after
    ''' the rebuild; with 3 overlays the import uses index 3 and returns Overlays(3).
    ''' </summary>
    Public Function ImportDatabase(ByVal Name As String) As BellenoSisOverlay
        'Import database ascii format file
        'returns the new or updated overlay 

        Dim Index As Integer = Overlays.Count

        sis.ImportDataset(Name, CShort(Index))
        updateOverlayList()
        Return Overlays(Index)
    End Function

    ''' <summary>
    ''' Only wraps the name; the list's contents are whatever the control holds under that name,
    ''' such as lists filled by an overlay's createList or apply methods.
    ''' </summary>
    Public Function CreateList(ByVal name As String) As BellenoSisNamedList
        'create a named list - use to read objects in layers
        Return New BellenoSisNamedList(sis, name)
    End Function

End Class
