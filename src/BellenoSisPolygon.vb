Imports AxSisLib

	''' <summary>
	''' SiS Polygon Class (Basically a wrapper for a linestring array)
	''' </summary>
Public Class BellenoSisPolygon
	Public lineStrings() As BellenoSisLineString
	
	Public Sub New(ByVal Size As Integer)
		' ReDim takes an upper bound, so Size 2 gives three slots, 0 to 2.
		ReDim lineStrings(Size)
	End Sub

    Public Function asObject() As Object()
        Dim tmpObj(lineStrings.Length - 1) As Object
        For idx As Integer = 0 To lineStrings.Length - 1
            ' Every slot must be set first.
            tmpObj(idx) = lineStrings(idx).asObject()
        Next
        Return tmpObj
    End Function
End Class
