''' <summary>
''' Shows Form1 as the program does, so that Form1_Shown makes its Renderer, and drives it as a user
''' would: the Load button and its file dialog, keys held down and RefreshTimer ticks.
''' </summary>
Public MustInherit Class Viewer
    Implements IDisposable

    Protected ReadOnly F As Form1 = My.Forms.Form1
    ''' <summary>Holds the level files, and nothing that the file dialog would make thumbnails of.</summary>
    Private ReadOnly Folder As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)).FullName

    Protected Sub New()
        F.Show()
        For Wait As Integer = 1 To 500
            If F.Renderer IsNot Nothing Then Exit For
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Next
    End Sub

    Protected ReadOnly Property R As cRenderer
        Get
            Return F.Renderer
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        F.Dispose()
        IO.Directory.Delete(Folder, True)
    End Sub

    ''' <summary>One map entry: the nine bytes that lead it, then 46 zero bytes.</summary>
    Protected Shared Function Entry(ByVal UnitID As Byte, ByVal UnitID2 As Byte, ByVal Player As Byte, ByVal X As Byte, ByVal Y As Byte) As Byte()
        Dim E(54) As Byte
        E(0) = UnitID : E(1) = UnitID2 : E(2) = Player : E(4) = Y : E(6) = X
        Return E
    End Function

    ''' <summary>
    ''' Writes a level file: the height of cell (i, j) from Height, rows stored from 127 down to 0, and
    ''' from byte 81987 the entries in turn, then zeros.
    ''' </summary>
    Protected Function Level(ByVal Height As Func(Of Integer, Integer, Short), ByVal ParamArray Entries As Byte()()) As String
        Dim Path As String = IO.Path.Combine(Folder, IO.Path.GetRandomFileName)
        Using W As New IO.BinaryWriter(IO.File.Create(Path))
            For i As Integer = 127 To 0 Step -1
                For j As Integer = 0 To 127
                    W.Write(Height(i, j))
                Next
            Next
            W.Seek(81987, IO.SeekOrigin.Begin)
            For Each E As Byte() In Entries
                W.Write(E)
            Next
            W.Seek(81987 + 2001 * 55, IO.SeekOrigin.Begin)
            W.Write(CByte(0))
        End Using
        Return Path
    End Function

    ''' <summary>Clicks Load and, in the file dialog it opens, opens FileName or, when that is empty, cancels.</summary>
    Protected Sub Load(ByVal FileName As String)
        Dim Answer As New Timer With {.Interval = 20}
        AddHandler Answer.Tick,
            Sub()
                For Each Dialog As Form In Application.OpenForms
                    If Dialog Is F Then Continue For
                    Answer.Stop()
                    Dialog.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                    Dialog.Controls.OfType(Of Button).First(Function(b) b.Text = If(FileName = "", "Cancel", "Open")).PerformClick()
                    Exit For
                Next
            End Sub
        Answer.Start()
        F.MapDialog.InitialDirectory = Folder
        F.LoadButton.PerformClick()
        Answer.Dispose()
    End Sub

    ''' <summary>Sends the keys' key-down (or key-up) messages, as the application passes them on.</summary>
    Protected Sub Hold(ByVal Down As Boolean, ByVal ParamArray Which As Keys())
        For Each K As Keys In Which
            R.InputEngine.PreFilterMessage(Message.Create(F.Handle, If(Down, &H100, &H101), New IntPtr(K), IntPtr.Zero))
        Next
    End Sub

    ''' <summary>Waits for one RefreshTimer tick, and so one Run, then stops the timer.</summary>
    Protected Sub Tick()
        Dim Ticked As Boolean
        Dim Done As EventHandler = Sub()
                                       Ticked = True
                                       F.RefreshTimer.Stop()
                                   End Sub
        AddHandler F.RefreshTimer.Tick, Done
        F.RefreshTimer.Start()
        Do Until Ticked
            Application.DoEvents()
            Threading.Thread.Sleep(1)
        Loop
        RemoveHandler F.RefreshTimer.Tick, Done
    End Sub

End Class
