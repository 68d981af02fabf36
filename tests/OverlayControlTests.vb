''' <summary>
''' Checks that the overlay list mirrors the map's overlays and drives them. Its items follow
''' imports, removals and renames, checkbox state maps to overlay status, and selection picks the
''' current overlay. Context menu items rename, zoom, and store a unique key column in an ini file.
''' </summary>
Public Class OverlayControlTests

    <Fact>
    Public Sub List_ShowsOverlaysAndRefreshesAfterChanges()
        Using f As New MapFixture
            f.Towns()
            f.Roads()
            Assert.Equal(New Object() {"towns", "roads"}, f.Box.Items.Cast(Of Object).ToArray())
            Assert.True(f.Box.GetItemChecked(1))
            ' Roads is hidden before towns is removed, so the check shown for the remaining item
            ' must come from its status after the list is rebuilt.
            f.Map.Overlays(1).Status = BellenoSisOverlay.OverlayStatus.SIS_INVISIBLE
            f.Map.removeOverlay(0)
            Assert.Equal(New Object() {"roads"}, f.Box.Items.Cast(Of Object).ToArray())
            Assert.False(f.Box.GetItemChecked(0))
            f.Map.Overlays(0).Status = BellenoSisOverlay.OverlayStatus.SIS_VISIBLE
            ' The overlay was made visible directly while its box is unchecked; refreshing the
            ' settings is expected to keep that status rather than reapply the checkbox.
            f.List.UpdateOverlaySettings()
            Assert.Equal(BellenoSisOverlay.OverlayStatus.SIS_VISIBLE, f.Map.Overlays(0).Status)
        End Using
    End Sub

    <Fact>
    Public Sub Check_MakesEditableAndUncheckInvisible()
        Using f As New MapFixture
            Dim ov As BellenoSisOverlay = f.Towns()
            f.Box.SetItemChecked(0, False)
            Assert.Equal(BellenoSisOverlay.OverlayStatus.SIS_INVISIBLE, ov.Status)
            f.Box.SetItemChecked(0, True)
            Assert.Equal(BellenoSisOverlay.OverlayStatus.SIS_EDITABLE, ov.Status)
        End Using
    End Sub

    <Fact>
    Public Sub Select_MakesAnEditableOverlayCurrent()
        Using f As New MapFixture
            Dim towns As BellenoSisOverlay = f.Towns()
            Dim roads As BellenoSisOverlay = f.Roads()
            Dim raised As Integer = 0
            AddHandler f.List.SelectedValueChanged, Sub() raised += 1
            f.Box.SelectedIndex = 1
            Assert.True(roads.Current)
            ' A merely visible overlay is expected not to become current when selected, yet both
            ' selection changes still raise SelectedValueChanged.
            towns.Status = BellenoSisOverlay.OverlayStatus.SIS_VISIBLE
            f.Box.SelectedIndex = 0
            Assert.True(roads.Current)
            Assert.Equal(2, raised)
        End Using
    End Sub

    <Fact>
    Public Sub Rename_AsksForANewName()
        Using f As New MapFixture
            f.Towns()
            f.Box.SelectedIndex = 0
            ' The answer is scheduled before the click because the click blocks in the modal
            ' dialog until the timer fills it in and confirms it.
            MapFixture.AnswerDialog("places")
            f.MenuItem("Rename").PerformClick()
            Assert.Equal("places", f.Map.Overlays(0).Name)
            Assert.Equal("places", f.Box.Items(0))
            f.Box.SelectedIndex = 0
            ' An empty answer is expected to leave the name unchanged.
            MapFixture.AnswerDialog("")
            f.MenuItem("Rename").PerformClick()
            Assert.Equal("places", f.Map.Overlays(0).Name)
        End Using
    End Sub

    <Fact>
    Public Sub ZoomExtents_ZoomsToTheSelectedOverlay()
        Using f As New MapFixture
            f.Roads()
            f.Towns()
            ' Index 1 is towns, imported second; its points span 10,10 to 70,80, the expected
            ' extent.
            f.Box.SelectedIndex = 1
            f.MenuItem("Zoom Extents").PerformClick()
            Assert.Equal("10,10,0,70,80,0", f.Map.theMapControl.GetViewExtent())
        End Using
    End Sub

    <Fact>
    Public Sub UniqueKey_IsSavedInTheIniFileAndChosenAgain()
        Using f As New MapFixture, g As New MapFixture
            Dim ini As String = f.WriteData("keys.ini", "[roads]", "KEY=Ref")
            Dim menu As ToolStripMenuItem = f.MenuItem("Set Unique Key")
            ' The item is disabled until the list has an ini file to save keys into.
            Assert.False(menu.Enabled)
            f.List.iniFile = New IniFile(ini)
            Assert.True(menu.Enabled)
            f.Towns()
            f.Box.SelectedIndex = 0
            Dim combo As ToolStripComboBox = CType(menu.DropDownItems(0), ToolStripComboBox)
            Assert.Equal(New Object() {"Name", "Pop", "X", "Y"}, combo.Items.Cast(Of Object).ToArray())
            combo.SelectedIndex = 1
            Dim saved As New IniFile(ini)
            Assert.Equal("Pop", saved("towns", "KEY"))
            Assert.Equal("Ref", saved("roads", "KEY"))

            ' A second fixture reading the same ini and importing the same towns file should
            ' preselect the saved Pop key.
            g.List.iniFile = New IniFile(ini)
            g.Map.ImportDatabase(Path.Combine(f.Folder, "towns.csv"))
            g.Box.SelectedIndex = 0
            Assert.Equal("Pop", CType(g.MenuItem("Set Unique Key").DropDownItems(0), ToolStripComboBox).Text)
        End Using
    End Sub
End Class
