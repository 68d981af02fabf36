Imports AxSisLib

	''' <summary>
	''' SIS Point - 
	''' more or less a subclass of Double Array to cast stuff. used for overlay/locus/polygon/filters
	''' </summary>
Public Class bellenoSisPoint
	Public x As Double = 0
	Public y As Double = 0
	Public z As Double = 0

	Public Sub New()

	End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Me.x = x
        Me.y = y
        Me.z = z
    End Sub

    ''' <summary>
    ''' Reads only elements 0 to 2. A shorter array throws IndexOutOfRangeException, and any extra
    ''' elements are ignored.
    ''' </summary>
    Public Sub New(ByVal pt As Double())
        x = pt(0)
        y = pt(1)
        z = pt(2)
    End Sub
    ''' <summary>
    ''' Returns a new three-element Object array holding the boxed x, y and z.
    ''' </summary>
    Public Function asObject() As Object()
		Dim tmpObj(2) As Object
		tmpObj(0) = x
		tmpObj(1) = y
		tmpObj(2) = z
		Return tmpObj
	End Function
	Public Overrides Function toString() As String
		Return x.ToString & "," & y.ToString & "," & z.ToString
	End Function
End Class
