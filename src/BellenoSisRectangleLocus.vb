Imports AxSisLib

	''' <summary>
	''' SiS(Used for creating a Rectangle Locus)
	''' </summary>
Public Class BellenoSisRectangleLocus
    Inherits BellenoSisLocus

    Protected Friend Sub New(ByVal theSIS As AxSisLib.AxSis, ByVal name As String, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        ' The base constructor runs first. Then the rectangle locus is created under the same name
        ' from corners (x1, y1) and (x2, y2).
        MyBase.New(theSIS, name)

        ' AxSIS so that we can call it directly since constructor is internal 
        '(To allow call back to parent, we want to call create on the main class)
        SIS.CreateRectLocus(name, x1, y1, x2, y2)
    End Sub

End Class
