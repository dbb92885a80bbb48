' Builds and drives a 128 by 128 cell terrain. The constructor creates the landscape, its material
' and the camera, fills a base height grid from a text file, and lays a textured cursor grid over
' it. LoadMap then reads a binary map: its 16-bit values are added to the base heights, and a
' later section yields unit records. OffsetLandPoints re-lays those map values under a wrapping
' scroll offset and slides the cursor texture. Every height write goes through SetLandHeight,
' which multiplies a cell index by 32 to get landscape coordinates, and each batch of writes ends
' with FlushHeightChanges.
Imports MTV3D65

Public Class cLands

    ''' <summary>
    ''' One record per occupied unit slot in the map file, with fields declared in the order LoadMap
    ''' reads them; a nonzero first byte marks an occupied slot.
    ''' </summary>
    Public Structure Units

        Dim UnitID As Byte
        Dim UnitID2 As Byte

        Dim UnitPlayer As Byte

        Dim Extra1 As Byte
        Dim PositionY As Byte
        Dim Extra2 As Byte
        Dim PositionX As Byte
        Dim Extra3 As Byte
        Dim Direction As Byte

        ''' <summary>
        ''' LoadMap sizes this to 46 bytes, indexes 0 to 45.
        ''' </summary>
        Dim ExtraInfo() As Byte

    End Structure

    Public Landscape As MTV3D65.TVLandscape

    Dim MaterialID As Integer

    ''' <summary>
    ''' A scrolled copy of Obstructions, filled only by OffsetLandPoints.
    ''' </summary>
    Dim ShowHeight(127, 127) As Int32

    ''' <summary>
    ''' Per-cell values read by LoadMap; zeros are replaced by -36, so empty cells sit 36 below
    ''' their base height.
    ''' </summary>
    Dim Obstructions(127, 127) As Int32

    ''' <summary>
    ''' Base heights from basic.txt, added under every height that is set.
    ''' </summary>
    Dim Base(127, 127) As Int32

    ''' <summary>
    ''' OffsetLandPoints keeps these in 0..127; FlushLand resets them to 0.
    ''' </summary>
    Public ScrollX As Integer
    Public ScrollZ As Integer

    Public Unit() As Units
    ''' <summary>
    ''' LoadMap appends from this count without resetting it, so FlushLand must run before a fresh
    ''' load to drop earlier units.
    ''' </summary>
    Public UnitCount As Integer

    Public Loaded As Boolean

    Dim CursorGrid As MTV3D65.TVMesh

    Dim Boss As cRenderer

    Sub New(ByVal myboss As cRenderer)

        Boss = myboss

        Landscape = New MTV3D65.TVLandscape
        Loaded = False
        ' InitShow replaces Landscape with the scene's landscape and sets MaterialID, so it must
        ' run before InitBaseMatrix writes heights and before CursorGrid uses MaterialID.
        InitShow()
        InitBaseMatrix()

        Dim ii As Integer
        Dim x As Single
        Dim z As Single

        Dim nx As Single
        Dim ny As Single
        Dim nz As Single
        Dim tu As Single
        Dim tv As Single
        Dim tu2 As Single
        Dim tv2 As Single
        Dim col As Integer

        Dim CursorGridTex As Integer
        Dim LandTex As Integer

        CursorGridTex = Boss.TextureFactory.LoadTexture(Boss.BasePath & "GridMarker5b.bmp", "CursorGrid")
        LandTex = Boss.TextureFactory.LoadTexture(Boss.BasePath & "LandTest.bmp", "LandTexture")

        Landscape.SetTexture(LandTex)
        Landscape.SetTextureScale(10, 10)

        CursorGrid = Boss.Scene.CreateMeshBuilder("CursorGrid")
        CursorGrid.AddFloorGrid(0, 0, 0, Landscape.GetLandRealWidth, Landscape.GetLandRealHeight, 4, 4, 4)
        CursorGrid.SetLightingMode(CONST_TV_LIGHTINGMODE.TV_LIGHTING_NORMAL)
        CursorGrid.SetMaterial(MaterialID)

        Dim VertexCount As Integer

        VertexCount = CursorGrid.GetVertexCount

        ' Lifts each vertex to 4 above the base height of its cell; vertices at or beyond cell 126
        ' get 70000 from GetLandBaseHeight.
        For ii = 0 To VertexCount - 1
            CursorGrid.GetVertex(ii, x, 0, z, nx, ny, nz, tu, tv, tu2, tv2, col)
            CursorGrid.SetVertex(ii, x, GetLandBaseHeight(x, z) + 4, z, nx, ny, nz, tu, tv, tu2, tv2, col)
        Next

        CursorGrid.SetTexture(CursorGridTex)
        CursorGrid.SetTextureModEnable(True)

    End Sub

    Sub FlushLand()
        ' Leaves one empty slot, which the first loaded unit overwrites because UnitCount is 0.
        ReDim Unit(0)
        UnitCount = 0
        ScrollX = 0
        ScrollZ = 0
    End Sub

    Sub InitBaseMatrix()

        Dim s As IO.StreamReader
        Dim str() As String
        Dim str2 As String

        ' Reads 16384 lines of three space-separated numbers: the first two pick the cell and the
        ' third is its base height.
        s = New IO.StreamReader(Application.StartupPath & "\Maps\basic.txt")
        For i As Integer = 0 To 127
            For j As Integer = 0 To 127
                str2 = s.ReadLine
                str = Split(str2, " ")
                Base(CInt(Val(str(0))), CInt(Val(str(1)))) = CInt(Val(str(2)))
                ' For example, a base of 10 gives a starting height of 10 / 5 + 3 = 5.
                SetLandHeight(i, j, CSng((Base(i, j) / 5) + 3))
            Next
        Next
        Landscape.FlushHeightChanges()

        s.Close()

    End Sub


    Sub LoadMap(ByVal FileName As String)

        Dim a As IO.FileStream
        Dim b As IO.BinaryReader

        a = New IO.FileStream(FileName, IO.FileMode.Open)
        b = New IO.BinaryReader(a)
        Try

            ' Rows run from 127 down and columns run up, so the file's first Int16 lands at (127,
            ' 0); this grid takes 32768 bytes.
            For i As Integer = 127 To 0 Step -1
                For j As Integer = 0 To 127
                    Obstructions(i, j) = b.ReadInt16
                Next
            Next

            For i As Integer = 127 To 0 Step -1
                For j As Integer = 0 To 127
                    ' For example, a value of 12 over base 10 gives 12 / 6 + 3 + 10 = 15, and a
                    ' value of 0 over base 10 gives -36 + 10 = -26.
                    If Obstructions(i, j) = 0 Then
                        Obstructions(i, j) = -36
                        SetLandHeight(i, j, (Obstructions(i, j) + Base(i, j)))
                    Else
                        SetLandHeight(i, j, CSng((Obstructions(i, j) / 6) + 3 + Base(i, j)))
                    End If
                Next
            Next

            Landscape.FlushHeightChanges()

            Dim x As Byte

            ' The unit section starts at a fixed byte offset, independent of the height data.
            a.Seek(81987, IO.SeekOrigin.Begin)

            ' Walks 2001 slots: an empty slot consumes one zero byte, and an occupied one consumes
            ' 55 bytes (the ID, 8 more fields, then 46 extra bytes).
            For i As Integer = 0 To 2000
                x = b.ReadByte
                If x <> 0 Then
                    ReDim Preserve Unit(UnitCount)
                    Unit(UnitCount).UnitID = x
                    Unit(UnitCount).UnitID2 = b.ReadByte
                    Unit(UnitCount).UnitPlayer = b.ReadByte
                    Unit(UnitCount).Extra1 = b.ReadByte
                    Unit(UnitCount).PositionY = b.ReadByte
                    Unit(UnitCount).Extra2 = b.ReadByte
                    Unit(UnitCount).PositionX = b.ReadByte
                    Unit(UnitCount).Extra3 = b.ReadByte
                    Unit(UnitCount).Direction = b.ReadByte
                    ReDim Unit(UnitCount).ExtraInfo(45)
                    For j As Integer = 0 To 45
                        Unit(UnitCount).ExtraInfo(j) = b.ReadByte
                    Next
                    UnitCount += 1
                End If
            Next

            ' Set only when every read succeeds; if a read throws, Finally closes the file and the
            ' error propagates with Loaded unchanged.
            Loaded = True

        Finally
            b.Close()
            a.Close()
        End Try

    End Sub

    Private Sub InitShow()

        Landscape = Boss.Scene.CreateLandscape("LandTexture")

        Landscape.DeleteAll()
        Landscape.CreateEmptyTerrain(CType(32, CONST_TV_LANDSCAPE_PRECISION), 14, 14, 0, 0, 0)
        Landscape.SetAffineLevel(CType(2, CONST_TV_LANDSCAPE_AFFINE))

        With Boss.MaterialFactory
            MaterialID = .CreateMaterial("LandMaterial")
            .SetAmbient(MaterialID, 0.09, 0.09, 0.09, 1)
            .SetDiffuse(MaterialID, 0.4, 0.4, 0.4, 1)
            .SetEmissive(MaterialID, 0, 0, 0, 1)
            .SetSpecular(MaterialID, 0, 0, 0, 1)
        End With

        Landscape.SetMaterial(MaterialID)
        Landscape.SetLightingMode(CONST_TV_LIGHTINGMODE.TV_LIGHTING_NORMAL)

        Boss.Camera.SetViewFrustum(60, 19000)
        Boss.Camera.SetPosition(1792, 350, -280)
        Boss.Camera.SetRotation(0.4, 0, 0)

    End Sub

    Public Sub Render()
        Landscape.Render()
        CursorGrid.Render()
    End Sub

    Public Sub OffsetTexts(ByVal x As Single, ByVal z As Single)
        CursorGrid.SetTextureModTranslationScale(x, z)
    End Sub

    Public Sub OffsetLandPoints(ByVal OffsetX As Integer, ByVal OffsetZ As Integer)

        Dim i As Integer
        Dim j As Integer

        Dim GX As Integer
        Dim GZ As Integer

        ' An offset other than 1 or 2, such as 0, leaves that axis unscrolled.
        If OffsetX = 1 Then ScrollX += 1
        If OffsetX = 2 Then ScrollX -= 1
        If OffsetZ = 1 Then ScrollZ += 1
        If OffsetZ = 2 Then ScrollZ -= 1

        ' Scrolling wraps with period 128, the size of the grid.
        If ScrollX < 0 Then ScrollX += 128
        If ScrollZ < 0 Then ScrollZ += 128
        If ScrollX > 127 Then ScrollX -= 128
        If ScrollZ > 127 Then ScrollZ -= 128

        For i = 0 To 127
            For j = 0 To 127

                GX = ScrollX + i
                GZ = ScrollZ + j
                ' Each source row and column lands on its own cell in 0..127. For example, ScrollX 5
                ' plus i 127 gives 132, which maps to 4.
                GX = GX Mod 128
                GZ = GZ Mod 128

                ShowHeight(GX, GZ) = Obstructions(i, j)

                ' Positive values use the same formula as LoadMap, and the -36 that LoadMap stored
                ' for empty cells takes the else branch, so unscrolled heights match LoadMap.
                If ShowHeight(GX, GZ) > 0 Then
                    SetLandHeight(GX, GZ, CSng((ShowHeight(GX, GZ) / 6) + 3 + Base(GX, GZ)))
                Else
                    SetLandHeight(GX, GZ, ShowHeight(GX, GZ) + Base(GX, GZ))
                End If

            Next j
        Next i

        Landscape.FlushHeightChanges()

        ' The translation grows with the engine tick count; for example, TickCount 5000 gives 0.1
        ' * 10 = 1.
        If OffsetX = 1 Then OffsetTexts(CSng(-0.1 * ((Boss.Engine.TickCount * 0.002))), 0)
        If OffsetX = 2 Then OffsetTexts(CSng(0.1 * ((Boss.Engine.TickCount * 0.002))), 0)
        If OffsetZ = 1 Then OffsetTexts(0, CSng(-0.1 * ((Boss.Engine.TickCount * 0.002))))
        If OffsetZ = 2 Then OffsetTexts(0, CSng(0.1 * ((Boss.Engine.TickCount * 0.002))))
    End Sub

    Function GetLandHeight(ByVal X As Integer, ByVal Z As Integer) As Integer
        ' Converts a cell index to landscape coordinates by multiplying by 32, and CInt rounds the
        ' height.
        Return CInt(Landscape.GetHeight(X * 32, Z * 32))
    End Function

    Function GetLandBaseHeight(ByVal X As Integer, ByVal Z As Integer) As Integer
        ' X and Z are landscape coordinates here, not cell indexes. The division is floating
        ' point, and CInt rounds to the nearest value (.5 goes to even), so X 100 gives 3.125 and
        ' cell 3; X at or beyond 126 * 32 = 4032 returns 70000.
        If X / 32 < 126 And Z / 32 < 126 Then
            Return Base(CInt(X / 32), CInt(Z / 32))
        Else
            Return 70000
        End If
    End Function

    Sub SetLandHeight(ByVal X As Integer, ByVal Z As Integer, ByVal NewHeight As Single)
        Landscape.SetHeight(X * 32, Z * 32, NewHeight, True, True)
    End Sub

End Class
