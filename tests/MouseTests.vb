''' <summary>
''' Drives the map with real pointer drags and checks the view extent strings that result. The view
''' is first set to the control's pixel size, so the test expects pixel offsets to carry over
''' directly as map units. A left drag is expected to zoom to the dragged box and a right drag to
''' pan.
''' </summary>
Public Class MouseTests
    ''' <summary>
    ''' Drags with real pointer input through xdotool while the form's messages are handled.
    ''' </summary>
    Private Shared Sub Drag(ByVal button As Integer, ByVal from As Drawing.Point, ByVal [to] As Drawing.Point)
        ' Button 1 is the left X button and 3 the right; the pauses give the form time to handle
        ' each step as a separate event.
        Dim p As Process = Process.Start("xdotool", String.Format("mousemove {0} {1} sleep 0.2 mousedown {4} sleep 0.2 mousemove {2} {3} sleep 0.2 mouseup {4} sleep 0.2", from.X, from.Y, [to].X, [to].Y, button))
        While Not p.HasExited
            Application.DoEvents()
        End While
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub Mouse_LeftDragZoomsAndRightDragPans()
        Using f As New MapFixture
            f.Form.Show()
            Dim sis As Control = f.Map.theMapControl
            For i As Integer = 1 To 20
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Next
            f.Map.zoomWindow(0, 0, sis.Width, sis.Height)
            Dim h As Integer = sis.Height
            Dim origin As Drawing.Point = sis.PointToScreen(Drawing.Point.Empty)
            Drag(1, origin + New Drawing.Size(50, 50), origin + New Drawing.Size(150, 100))
            ' Screen y grows downward while map y grows upward, so pixel rows 50 to 100 become map
            ' y from h-100 to h-50.
            Assert.Equal(String.Format("50,{0},0,150,{1},0", h - 100, h - 50), f.Map.theMapControl.GetViewExtent())
            Assert.Equal(1, f.Map.theMapControl.GetInt(4, 0, "_bPopupMenu&"))
            f.Map.zoomWindow(0, 0, sis.Width, h)
            Drag(3, origin + New Drawing.Size(100, 60), origin + New Drawing.Size(120, 80))
            Assert.Equal(String.Format("-20,20,0,{0},{1},0", sis.Width - 20, h + 20), f.Map.theMapControl.GetViewExtent())
        End Using
    End Sub
End Class
