<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A form holding a map and its overlay list, linked as a program links them, and a folder for the
''' data files that a test writes.
''' </summary>
Public Class MapFixture
    Implements IDisposable

    Public Form As New Form With {.ClientSize = New Drawing.Size(500, 400), .StartPosition = FormStartPosition.Manual}
    Public Map As New BellenoSisMapControl With {.Dock = DockStyle.Fill}
    Public List As New BellenoSisOverlayControl With {.Dock = DockStyle.Left}
    Public Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Public Sub New()
        Form.Controls.Add(Map)
        Form.Controls.Add(List)
        Map.OverlayControl = List
    End Sub

    Public ReadOnly Property Box As CheckedListBox
        Get
            Return CType(List.Controls(0), CheckedListBox)
        End Get
    End Property

    Public Function WriteData(ByVal name As String, ByVal ParamArray lines() As String) As String
        Dim file As String = Path.Combine(Folder, name)
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    ''' <summary>
    ''' Imports towns A (10,10), B (20,40) and C (70,80) with populations 100, 250 and 50.
    ''' </summary>
    Public Function Towns() As BellenoSisOverlay
        Return Map.ImportDatabase(WriteData("towns.csv", "Name,Pop,X,Y", "A,100,10,10", "B,250,20,40", "C,50,70,80"))
    End Function

    Public Function RoadsFile() As String
        Return WriteData("roads.csv", "Ref,X,Y", "M1,5,5")
    End Function

    Public Function Roads() As BellenoSisOverlay
        Return Map.ImportDatabase(RoadsFile())
    End Function

    Public Shared Function Names(ByVal list As BellenoSisNamedList) As String()
        Return Enumerable.Range(0, list.size).Select(Function(i) list.ItemStr(i, "Name")).ToArray()
    End Function

    Public Function MenuItem(ByVal text As String) As ToolStripMenuItem
        Return List.getContextMenu.Items.OfType(Of ToolStripMenuItem).First(Function(m) m.Text = text)
    End Function

    ''' <summary>
    ''' Answers the next dialog that opens: types text into its focused field and confirms it.
    ''' </summary>
    Public Shared Sub AnswerDialog(ByVal text As String)
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim dialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                               If dialog Is Nothing Then Return
                               t.Stop()
                               dialog.ActiveControl.Text = text
                               dialog.AcceptButton.PerformClick()
                           End Sub
        t.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
        Directory.Delete(Folder, True)
    End Sub
End Class
