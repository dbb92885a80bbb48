' Stand-in for the MTV3D65 3D engine library: the landscape. It draws nothing; it keeps a height
' for every grid point 32 world units apart over the terrain that CreateEmptyTerrain makes.

Public Class TVLandscape
    Private Const Spacing As Single = 32
    Private Heights(-1, -1) As Single
    Private OriginX, OriginY, OriginZ As Single
    Private Width, Depth As Single

    Public Sub DeleteAll()
        Heights = New Single(-1, -1) {}
        Width = 0 : Depth = 0
    End Sub

    ''' <summary>Each chunk is 256 world units wide.</summary>
    Public Sub CreateEmptyTerrain(ByVal Precision As CONST_TV_LANDSCAPE_PRECISION, ByVal ChunksX As Integer, ByVal ChunksZ As Integer, ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Width = ChunksX * 256 : Depth = ChunksZ * 256
        OriginX = x : OriginY = y : OriginZ = z
        Heights = New Single(CInt(Width / Spacing), CInt(Depth / Spacing)) {}
    End Sub

    Public Function GetLandRealWidth() As Single
        Return Width
    End Function

    Public Function GetLandRealHeight() As Single
        Return Depth
    End Function

    ''' <summary>Stores the height at the nearest grid point; a point off the terrain is ignored.</summary>
    Public Sub SetHeight(ByVal x As Single, ByVal z As Single, ByVal Height As Single, Optional ByVal UpdateNow As Boolean = True, Optional ByVal Smooth As Boolean = False)
        Dim i As Integer = CInt((x - OriginX) / Spacing), j As Integer = CInt((z - OriginZ) / Spacing)
        If i < 0 Or j < 0 Or i > Heights.GetUpperBound(0) Or j > Heights.GetUpperBound(1) Then Exit Sub
        Heights(i, j) = Height - OriginY
    End Sub

    ''' <summary>Interpolates between the four grid points around (x, z); off the terrain it is 0.</summary>
    Public Function GetHeight(ByVal x As Single, ByVal z As Single) As Single
        Dim fx As Single = (x - OriginX) / Spacing, fz As Single = (z - OriginZ) / Spacing
        If fx < 0 Or fz < 0 Or fx > Heights.GetUpperBound(0) Or fz > Heights.GetUpperBound(1) Then Return 0
        Dim i As Integer = CInt(Math.Floor(fx)), j As Integer = CInt(Math.Floor(fz))
        Dim i2 As Integer = Math.Min(i + 1, Heights.GetUpperBound(0)), j2 As Integer = Math.Min(j + 1, Heights.GetUpperBound(1))
        Dim tx As Single = fx - i, tz As Single = fz - j
        Return OriginY + (Heights(i, j) * (1 - tx) + Heights(i2, j) * tx) * (1 - tz) + (Heights(i, j2) * (1 - tx) + Heights(i2, j2) * tx) * tz
    End Function

    Public Sub FlushHeightChanges()
    End Sub

    Public Sub SetAffineLevel(ByVal Affine As CONST_TV_LANDSCAPE_AFFINE)
    End Sub

    Public Sub SetMaterial(ByVal Material As Integer)
    End Sub

    Public Sub SetLightingMode(ByVal Mode As CONST_TV_LIGHTINGMODE)
    End Sub

    Public Sub SetTexture(ByVal Texture As Integer)
    End Sub

    Public Sub SetTextureScale(ByVal x As Single, ByVal z As Single)
    End Sub

    Public Sub Render()
    End Sub
End Class
