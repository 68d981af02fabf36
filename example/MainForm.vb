''' <summary>
''' The example program: a form holding the map and its overlay list, linked, that opens each file
''' named on its command line: a .swd workspace with LoadSWD, anything else with ImportDatabase.
''' </summary>
Public Class MainForm
    Inherits Form

    Private map As New BellenoSisMapControl With {.Dock = DockStyle.Fill}
    Private overlayList As New BellenoSisOverlayControl With {.Dock = DockStyle.Left}

    Public Sub New(ByVal files() As String)
        Text = "WellaTix example"
        ClientSize = New Size(640, 400)
        Controls.Add(map)
        Controls.Add(overlayList)
        map.OverlayControl = overlayList
        overlayList.iniFile = New IniFile("Example.ini")
        For Each file As String In files
            If Path.GetExtension(file).ToLower() = ".swd" Then
                map.LoadSWD(file)
            Else
                map.ImportDatabase(file)
            End If
        Next
    End Sub

    <STAThread()>
    Public Shared Sub Main(ByVal args() As String)
        Application.Run(New MainForm(args))
    End Sub
End Class
