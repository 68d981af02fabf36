''' <summary>
''' Keeps a locus's geometry test and test mode in fields and pushes both to the AxSis control under
''' the locus name whenever either one is set. The protected constructor starts every locus in
''' extents mode with the contain test.
''' </summary>
Public Class BellenoSisLocus
    Inherits BellenoSisBaseClass
    Enum eGeometryTest As Integer
        SIS_GT_EQUAL = 0
        SIS_GT_DISJOINT = 1
        SIS_GT_INTERSECT = 2
        SIS_GT_TOUCH = 3
        SIS_GT_CROSS = 4
        SIS_GT_CROSSBY = 5
        SIS_GT_WITHIN = 6
        SIS_GT_CONTAIN = 7
        SIS_GT_OVERLAP = 8
    End Enum

    Enum eTestMode As Integer
        SIS_GM_ORIGIN = 0
        SIS_GM_EXTENTS = 1
        SIS_GM_GEOMETRY = 2
    End Enum

    Private sName As String

    Public ReadOnly Property name As String
        Get
            Return sName
        End Get
    End Property

    Private _testmode As BellenoSisLocus.eTestMode
    Private _geometryTest As BellenoSisLocus.eGeometryTest

    Protected Sub New(ByVal theSis As AxSisLib.AxSis, ByVal name As String)
        MyBase.New(theSis)
        sName = name
        ' Setting testMode first sends the default geometry test SIS_GT_EQUAL with extents mode;
        ' the next line then sends contain with extents, so the locus ends with the pair named
        ' here.
        Me.testMode = eTestMode.SIS_GM_EXTENTS
        Me.geometryTest = eGeometryTest.SIS_GT_CONTAIN
    End Sub

    Public Property testMode() As eTestMode
        Get
            Return _testmode
        End Get
        Set(ByVal value As eTestMode)
            _testmode = value
            SIS.ChangeLocusTestMode(sName, _geometryTest, _testmode)
        End Set
    End Property

    Public Property geometryTest() As eGeometryTest
        Get
            Return _geometryTest
        End Get
        Set(ByVal value As eGeometryTest)
            _geometryTest = value
            SIS.ChangeLocusTestMode(sName, _geometryTest, _testmode)
        End Set
    End Property

End Class
