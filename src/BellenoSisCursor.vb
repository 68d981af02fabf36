''' <summary>
''' Steps through the rows of an overlay or a named list with an AxSis cursor named after the source
''' plus "_crsr", keeping the current row in Data keyed by field name. Both constructors open the
''' cursor, record the field names in FieldList in cursor order and seed Data, then move to the
''' first row. Every move refreshes Data by position, so FieldList and the tab-split values must
''' line up field for field. The moves set bAtBeginning and bAtEnd to report whether the cursor has
''' reached either end.
''' </summary>
Public Class BellenoSisCursor
    Inherits BellenoSisBaseClass

    Private myName As String
    Private FieldList As New List(Of String)
    Public bAtBeginning As Boolean
    Public bAtEnd As Boolean
    Public Data As New Dictionary(Of String, String)

    'Allows indexing into the current record
    Default Public ReadOnly Property DataItem(ByVal Name As String) As String
        Get
            Try
                ' A field name that is not in Data makes Item throw, which is caught so that the
                ' indexer returns Nothing instead.
                Return Data.Item(Name)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return myName
        End Get
    End Property

    Protected Friend Sub New(ByVal theSIS As AxSisLib.AxSis, ByVal oOverlay As BellenoSisOverlay, Optional ByVal fields As String = "", Optional ByVal ForwardsOnly As Boolean = False)
        MyBase.New(theSIS)

        myName = oOverlay.Name & "_crsr"
        Dim numFields As Integer
        SIS.OpenOverlayCursor(myName, oOverlay.Index, fields, 1)
        ' numFields is the last field index, so the loop below runs once for each cursor field.
        numFields = SIS.GetNumCursorFields(myName) - 1
        Dim Results As String, ResultsAry() As String
        ' Values come back as one tab-joined string with NULL for null fields, and field names
        ' come back the same way from description index -1.
        Results = SIS.GetCursorFieldValues(myName, vbTab, "NULL")
        ResultsAry = Results.Split(vbTab)

        Dim FieldsAry() As String, lngFields As Integer
        Dim FieldNames As String = SIS.GetCursorFieldDescription(myName, -1)
        FieldsAry = FieldNames.Split(vbTab)
        For lngFields = 0 To numFields
            FieldList.Add(FieldsAry(lngFields))
            Data.Add(FieldsAry(lngFields), ResultsAry(lngFields))
        Next
        GotoBeginning()
    End Sub

    Protected Friend Sub New(ByVal theSIS As AxSisLib.AxSis, ByVal oList As BellenoSisNamedList, Optional ByVal fields As String = "")
        MyBase.New(theSIS)

        myName = oList.name & "_crsr"
        Dim numFields As Integer
        SIS.OpenListCursor(myName, oList.name, fields)
        numFields = SIS.GetNumCursorFields(myName) - 1

        For lngFields As Integer = 0 To numFields
            ' The list form reads each field's name and value by index rather than splitting one
            ' tab-joined string.
            FieldList.Add(SIS.GetCursorFieldDescription(myName, lngFields))
            Data.Add(FieldList(lngFields), SIS.GetCursorFieldStr(myName, lngFields))
        Next
        GotoBeginning()
    End Sub

    Public Function getFields() As String
        Return SIS.GetCursorFieldDescription(Name, -1)
    End Function

    Public Sub GotoBeginning()
        SIS.MoveCursorToBegin(myName)
        GetData()
        bAtBeginning = True : bAtEnd = False
    End Sub

    Public Sub GotoEnd()
        SIS.MoveCursorToEnd(myName)
        GetData()
        bAtBeginning = False : bAtEnd = True
    End Sub

    Public Sub GotoNext()
        Move(1)
    End Sub

    Public Sub GotoPrevious()
        Move(-1)
    End Sub

    Public Sub Move(Optional ByVal Delta As Integer = 1)
        bAtBeginning = False : bAtEnd = False
        Dim Result As Integer = SIS.MoveCursor(myName, Delta)
        ' A return short of Delta means the cursor hit an end: e.g. Move(5) returning 2 sets
        ' bAtEnd, and Move(-1) returning 0 sets bAtBeginning.
        If Result <> Delta Then
            If Delta > 0 Then bAtEnd = True
            If Delta < 0 Then bAtBeginning = True
        End If
        GetData()
    End Sub


    Private Sub GetData()
        SIS.OpenCursorItem(myName)
        Dim Results As String, ResultsAry() As String, lngFields As Integer
        Results = SIS.GetCursorFieldValues(myName, vbTab, "NULL")
        ResultsAry = Results.Split(vbTab)
        For lngFields = 0 To Data.Count - 1
            ' Values are written by position, so the order of FieldList must match the order of
            ' the split values; Data keeps its keys and only their values change.
            Data(FieldList(lngFields)) = ResultsAry(lngFields)
        Next
    End Sub

    Public Sub openCurrentItem()
        SIS.OpenCursorItem(myName)
    End Sub

End Class
