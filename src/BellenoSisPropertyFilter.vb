Imports AxSisLib

	''' <summary>
	''' SiS (Filter should only be accessible from the AxSis object as of now).
	'''		When using this to FILTER shape do not try to change any properties
	'''		/formula is the only property that should be exposed
	''' </summary>
Public Class BellenoSisPropertyFilter
    Inherits BellenoSisBaseClass

    Private sName As String
    Private sFormula As String

    Protected Friend Sub New(ByVal theSIS As AxSisLib.AxSis, ByVal name As String, ByVal formula As String)
        MyBase.New(theSIS)
        Me.name = name
        ' Name is set before formula because the formula setter creates the filter under the
        ' current name.
        Me.formula = formula
    End Sub

    Public Property name() As String
        Get
            Return sName
        End Get
        Set(ByVal value As String)
            sName = value
        End Set
    End Property
    Public Property formula() As String
        Get
            Return sFormula
        End Get
        Set(ByVal value As String)
            ' Each formula assignment creates the filter again. Changing name afterwards does not
            ' recreate it under the new name.
            sFormula = value
            SIS.CreatePropertyFilter(sName, sFormula)
        End Set
    End Property

End Class
