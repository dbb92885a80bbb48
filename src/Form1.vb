''' <summary>
''' Creates the renderer once the form is shown, bound to the RenderView control's window handle,
''' then calls its Run on every timer tick, and hands a map file chosen in the dialog to it.
''' </summary>
Public Class Form1
    Public Renderer As cRenderer

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Renderer = New cRenderer(RenderView.Handle)
    End Sub

    Private Sub RefreshTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshTimer.Tick
        Renderer.Run()
    End Sub

    Private Sub LoadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadButton.Click
        If MapDialog.ShowDialog() <> DialogResult.OK Then Exit Sub
        If MapDialog.FileName = String.Empty Then Exit Sub
        Renderer.LoadMap(MapDialog.FileName)
    End Sub

End Class
