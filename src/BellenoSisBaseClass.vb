''' <summary>
''' Gives typed access to named properties of one object inside the AxSis control, addressed by the
''' protected ItemType and ItemIndex fields that subclasses fill in. The Flt, Int and Str indexers
''' pass those two fields to the matching Get or Set wrapper, which adds the type suffix the
''' property name needs before calling the control. The constructor only stores the control, so a
''' subclass must set ItemType and ItemIndex before the indexers are used.
''' </summary>
Public MustInherit Class BellenoSisBaseClass
    Protected ItemType As BellenoSisMapControl.Property_Object_Types
    Protected ItemIndex As Integer
    Protected SIS As AxSisLib.AxSis

    'Simply retrieve and set the property values from the SIS as if were indexed array
    Default Public Property Flt(ByVal Name As String) As Double
        Get
            ' Because Flt is the default member, item("x") reads the float property "x#" of the
            ' object at ItemType and ItemIndex.
            Return GetFlt(ItemType, ItemIndex, Name)
        End Get
        Set(ByVal Value As Double)
            SetFlt(ItemType, ItemIndex, Name, Value)
        End Set
    End Property

    Public Property Int(ByVal Name As String) As Integer
        Get
            Return GetInt(ItemType, ItemIndex, Name)
        End Get
        Set(ByVal Value As Integer)
            SetInt(ItemType, ItemIndex, Name, Value)
        End Set
    End Property

    Public Property [Str](ByVal Name As String) As String
        Get
            Return GetStr(ItemType, ItemIndex, Name)
        End Get
        Set(ByVal Value As String)
            SetStr(ItemType, ItemIndex, Name, Value)
        End Set
    End Property


    'Simple wrapper for the SIS.getInt command
    Protected Function GetInt(ByVal objectType As BellenoSisMapControl.Property_Object_Types, ByVal nObject As Integer, ByVal Name As String) As Integer
        ' A name that already ends in & is passed unchanged, so "_id" and "_id&" both reach the
        ' control as "_id&".
        If Not Name.EndsWith("&") Then Name &= "&"
        Return SIS.GetInt(objectType, nObject, Name)
    End Function

    'Simple wrapper for the SIS.SetInt command
    Protected Sub SetInt(ByVal objectType As BellenoSisMapControl.Property_Object_Types, ByVal nObject As Integer, ByVal Name As String, ByVal Value As Integer)
        If Not Name.EndsWith("&") Then Name &= "&"
        SIS.SetInt(objectType, nObject, Name, Value)
    End Sub

    'Simple wrapper for the SIS.getFlt command
    Protected Function GetFlt(ByVal objectType As BellenoSisMapControl.Property_Object_Types, ByVal nObject As Integer, ByVal Name As String) As Double
        ' Float property names carry a # suffix, added only when it is missing, in the same way as
        ' the & for integers.
        If Not Name.EndsWith("#") Then Name &= "#"
        Return SIS.GetFlt(objectType, nObject, Name)
    End Function

    'Simple wrapper for the SIS.SetFlt command
    Protected Sub SetFlt(ByVal objectType As BellenoSisMapControl.Property_Object_Types, ByVal nObject As Integer, ByVal Name As String, ByVal Value As Double)
        If Not Name.EndsWith("#") Then Name &= "#"
        SIS.SetFlt(objectType, nObject, Name, Value)
    End Sub

    'Simple wrapper for the SIS.getStr command
    Protected Function GetStr(ByVal objectType As BellenoSisMapControl.Property_Object_Types, ByVal nObject As Integer, ByVal Name As String) As String
        ' String property names carry a $ suffix, added only when it is missing.
        If Not Name.EndsWith("$") Then Name &= "$"
        Return SIS.GetStr(objectType, nObject, Name)
    End Function

    'Simple wrapper for the SIS.SetStr command
    Protected Sub SetStr(ByVal objectType As BellenoSisMapControl.Property_Object_Types, ByVal nObject As Integer, ByVal Name As String, ByVal Value As String)
        If Not Name.EndsWith("$") Then Name &= "$"
        SIS.SetStr(objectType, nObject, Name, Value)
    End Sub

    'Simple wrapper for the SIS.SetProperty command
    Protected Sub setProperty(ByVal objectType As BellenoSisMapControl.Property_Object_Types, ByVal nObject As Integer, ByVal propertyName As String, ByVal value As Object)
        ' Unlike the typed wrappers, this passes the property name exactly as given, with no
        ' suffix added.
        SIS.SetProperty(objectType, nObject, propertyName, value)
    End Sub

    Protected Sub New(ByVal theSIS As AxSisLib.AxSis)
        SIS = theSIS
    End Sub

End Class
