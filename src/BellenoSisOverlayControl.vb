''' <summary>
''' List positions are assumed to match KSIS.Overlays indices, since item checks and selections
''' index overlays by position.
''' </summary>
Public Class BellenoSisOverlayControl
	''' <summary>
	''' Points to the "Parent" BellenoSisMapControl that contains the Overlay
	''' </summary>
	Private KSIS As BellenoSisMapControl
    Private _Ini As Brimeto.BELLENO.Tools.IniFile

	''' <summary>
	''' Event for changes in value
	''' </summary>
	Public Delegate Sub SelectedValueChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
	Public Event SelectedValueChanged As SelectedValueChangedEventHandler

	''' <summary>
	''' Get/Set Text, redirecting to the list box
	''' </summary>
	Public Overrides Property Text() As String
		Get
			Return lstOverlays.Text
		End Get
		Set(ByVal Value As String)
			lstOverlays.Text = Value
		End Set
	End Property

	''' <summary>
	''' Redirect Context Menu Get value for public
	''' </summary>
	Public ReadOnly Property getContextMenu() As Windows.Forms.ContextMenuStrip
		Get
			Return mnuRightClick
		End Get
	End Property

    Public Property iniFile() As Brimeto.BELLENO.Tools.IniFile
        Get
            Return _Ini
        End Get
        Set(ByVal value As Brimeto.BELLENO.Tools.IniFile)
            _Ini = value
            ' The designer leaves Set Unique Key disabled, and only setting an ini file enables it
            ' because the key is stored there.
            SetUniqueKeyToolStripMenuItem.Enabled = True
        End Set
    End Property
	''' <summary>
	''' Parent (KSIS: This Userset control is hooked into a Docking Window not a main Container)
	''' </summary>
	Public Property ParentControl() As BellenoSisMapControl
		Get
			Return KSIS
		End Get
		Set(ByVal Value As BellenoSisMapControl)
			KSIS = Value
			If (Not KSIS Is Nothing) Then
				lstOverlays.Items.Clear()
				UpdateOverlaySettings()
			End If
		End Set
	End Property

	''' <summary>
	''' Updates the CheckList and State of current overlays
	''' </summary>
	Public Sub UpdateOverlaySettings()
		Dim o As BellenoSisOverlay
		lstOverlays.Items.Clear()
		' Adding a checked item raises ItemCheck, which would make the overlay editable.
		RemoveHandler lstOverlays.ItemCheck, AddressOf lstOverlays_ItemCheck
		For Each o In KSIS.Overlays
			' Checked means any status other than SIS_INVISIBLE.
			lstOverlays.Items.Add(o.Name, (o.Status <> BellenoSisOverlay.OverlayStatus.SIS_INVISIBLE))
		Next
		AddHandler lstOverlays.ItemCheck, AddressOf lstOverlays_ItemCheck
	End Sub

	''' <summary>
	''' Check action on listbox items - changes overlay status (selectable/invisiable/visiable - noneditable)
	''' </summary>
	Private Sub lstOverlays_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstOverlays.ItemCheck
		Dim thisOL As BellenoSisOverlay
		' ItemCheck fires before the item's state changes, so e.NewValue gives the state being
		' set. Checking always sets SIS_EDITABLE.
		thisOL = KSIS.Overlays(e.Index)
		If (e.NewValue = CheckState.Unchecked) Then
			thisOL.Status = BellenoSisOverlay.OverlayStatus.SIS_INVISIBLE
		Else
			thisOL.Status = BellenoSisOverlay.OverlayStatus.SIS_EDITABLE
		End If
	End Sub

	''' <summary>
	''' Change selection status. Status must be other than invisiable to set as current
	''' </summary>
	Private Sub lstOverlays_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOverlays.SelectedValueChanged
		If lstOverlays.SelectedIndex > -1 Then
			Dim thisOL As BellenoSisOverlay
			thisOL = KSIS.Overlays(lstOverlays.SelectedIndex)
			' Only an editable overlay becomes current.
			If (thisOL.Status = BellenoSisOverlay.OverlayStatus.SIS_EDITABLE) Then
				thisOL.Current = True
			End If
			If SetUniqueKeyToolStripMenuItem.Enabled Then updateCmbUniqueKeyOptions()
		End If
		RaiseEvent SelectedValueChanged(sender, e)
	End Sub


	''' <summary>
	''' Renames overlay (LST ctrl / debug selected item -> overlay Name)
	''' </summary>
	Private Sub RenameToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RenameToolStripMenuItem.Click
		If lstOverlays.SelectedIndex > -1 Then
			Dim thisOL As BellenoSisOverlay
			thisOL = KSIS.FindOverlay(lstOverlays.Text)
			If thisOL IsNot Nothing Then
				Dim newName As String
				newName = InputBox("New Name", "Rename Overlay", "")
				' Cancel and an empty box both give "", which keeps the old name.
				If newName.Length > 0 Then thisOL.Name = newName
				' Rebuilding the list shows the new name but clears the selection.
				UpdateOverlaySettings()
			End If
		End If
	End Sub

	''' <summary>
	''' Zoom to Extents of overlay (LST ctrl / debug selected item -> overlay Name)
	''' </summary>
	Private Sub ZoomExtentsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZoomExtentsToolStripMenuItem.Click
		KSIS.zoomOverlay(lstOverlays.Text)
	End Sub
	''' <summary>
	''' Lists the selected overlay's attribute names and preselects the key saved under the
	''' overlay's name.
	''' </summary>
	Private Sub updateCmbUniqueKeyOptions()
		Dim thisOL As BellenoSisOverlay = KSIS.FindOverlay(lstOverlays.Text)
		' An unknown name leaves the previous choices in place.
		If thisOL IsNot Nothing Then
			cmbUniqueKeyOptions.Items.Clear()
            For Each attKVP As KeyValuePair(Of String, String) In thisOL.Attributes
                cmbUniqueKeyOptions.Items.Add(attKVP.Key)
            Next
            If _Ini IsNot Nothing Then
                Dim keyName As String = _Ini(lstOverlays.Text, "KEY")
                ' The saved key is selected only if the overlay still has that attribute.
                If thisOL.Attributes.ContainsKey(keyName) Then
                    ' Changing the selection raises SelectedIndexChanged, which writes the same
                    ' key back to the ini file.
                    cmbUniqueKeyOptions.SelectedIndex = cmbUniqueKeyOptions.FindString(keyName)
                End If

            End If
		End If
    End Sub

    Private Sub cmbUniqueKeyOptions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbUniqueKeyOptions.SelectedIndexChanged
        ' The key is stored under the displayed name, so a renamed overlay leaves its key under
        ' the old section.
        _Ini(lstOverlays.Text, "KEY") = cmbUniqueKeyOptions.Text
    End Sub
End Class
