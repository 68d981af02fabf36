''' <summary>
''' Holds an ordered array of points and converts it to the object-array and bracketed text forms
''' used elsewhere, with size always equal to the array length.
''' </summary>
Public Class BellenoSisLineString
    Public pts() As bellenoSisPoint
    Public ReadOnly Property size() As Integer
        Get
            Return pts.Length
        End Get
    End Property

    'Initialize the structure
    Public Sub New(ByVal Size As Integer)
        ' ReDim takes the upper bound, so New(3) makes 4 empty slots.
        ReDim pts(Size)
    End Sub

    Public Sub New(ByVal ptList(,) As Double)
        ' The point count is the element count divided by three, e.g. a 4x3 array has 12 elements
        ' and gives pts(3), four points read from columns 0, 1 and 2.
        ReDim pts(ptList.Length / 3 - 1)
        For lngPt As Integer = 0 To pts.Length - 1
            pts(lngPt) = New bellenoSisPoint(ptList(lngPt, 0), ptList(lngPt, 1), ptList(lngPt, 2))
        Next
    End Sub

    'Convert the array of points into an array of objects
    Public Function asObject() As Object()
        Dim arr(pts.Length - 1) As Object
        For lngPts As Integer = 0 To pts.Length - 1
            arr(lngPts) = pts(lngPts).asObject
        Next
        Return arr
    End Function

    Public Overrides Function toString() As String
        'Give a simple string version of this object
        Dim sb As New Text.StringBuilder, pt As bellenoSisPoint
        For Each pt In pts
            sb.Append("[")
            sb.Append(pt.toString)
            ' Every point, the last included, is followed by a comma.
            sb.Append("],")
        Next
        Return sb.ToString
    End Function
End Class
