''' <summary>
''' Gives access to one named list held by the map control. Every read passes the stored name, an
''' item index and a property name to the control, so apart from the name the object holds no data
''' and reflects whatever list currently has that name. openItem and setCurrent both make an item
''' the control's current item.
''' </summary>
Public Class BellenoSisNamedList : Inherits BellenoSisBaseClass
    'Provides access to Named List functions

    Private sName As String

    Protected Friend Sub New(ByVal theSis As AxSisLib.AxSis, ByVal name As String)
        MyBase.New(theSis)
        sName = name
    End Sub

    ''' <summary>
    ''' As the default property it allows list(i, "prop") to read an integer property of item i.
    ''' </summary>
    Default Public ReadOnly Property ItemInt(ByVal Index As Integer, ByVal propertyName As String) As Integer
        Get
            Return SIS.GetListItemInt(sName, Index, propertyName)
        End Get
    End Property


    Public ReadOnly Property ItemStr(ByVal Index As Integer, ByVal propertyName As String) As String
        Get
            Return SIS.GetListItemStr(sName, Index, propertyName)

        End Get
    End Property

    Public ReadOnly Property ItemFlt(ByVal Index As Integer, ByVal propertyName As String) As Double
        Get
            Return SIS.GetListItemFlt(sName, Index, propertyName)
        End Get
    End Property


    ''' <summary>
    ''' fields defaults to an empty string here, whereas the overlay's Cursor defaults it to
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Cursor(Optional ByVal fields As String = "") As BellenoSisCursor
        Get
            Return New BellenoSisCursor(SIS, Me, fields)
        End Get
    End Property

    Public Sub openItem(ByVal index As Integer)
        'make the numbered item the current item
        SIS.OpenList(sName, index)
    End Sub
    Public ReadOnly Property size() As Integer
        Get
            Return SIS.GetListSize(sName)
        End Get
    End Property

    Public ReadOnly Property name() As String
        Get
            Return sName
        End Get
    End Property

    Public Sub setCurrent(ByVal index As Integer)
        SIS.OpenList(sName, index)
    End Sub

    Public Function getExtents() As String
        Return SIS.GetListExtent(sName)
    End Function

End Class
