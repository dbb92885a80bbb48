' Stand-in for the MTV3D65 3D engine library: meshes, actors and the 2D screen. It draws nothing;
' a mesh keeps its position and the vertices of its floor grids.

Public Class TVMesh
    Private Position As TV_3DVECTOR
    ''' <summary>Each vertex: x, y, z, nx, ny, nz, tu1, tv1, tu2, tv2 and the colour.</summary>
    Private Vertices As New List(Of Single())

    ''' <summary>Reads no geometry: the mesh stays blank, and a missing file is logged.</summary>
    Public Function LoadXFile(ByVal FileName As String) As Boolean
        Return Found(FileName)
    End Function

    ''' <summary>An independent copy.</summary>
    Public Function Duplicate(Optional ByVal Name As String = "") As TVMesh
        Duplicate = New TVMesh
        Duplicate.Position = Position
        For Each v As Single() In Vertices
            Duplicate.Vertices.Add(CType(v.Clone, Single()))
        Next
    End Function

    ''' <summary>Releases what the mesh holds.</summary>
    Public Sub Destroy()
        Position = New TV_3DVECTOR
        Vertices.Clear()
    End Sub

    Public Sub SetPosition(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Position.x = x : Position.y = y : Position.z = z
    End Sub

    Public Function GetPosition() As TV_3DVECTOR
        Return Position
    End Function

    ''' <summary>A flat grid of NumX by NumZ cells from (X1, Z1) to (X2, Z2) at the given altitude.</summary>
    Public Sub AddFloorGrid(ByVal Texture As Integer, ByVal X1 As Single, ByVal Z1 As Single, ByVal X2 As Single, ByVal Z2 As Single, ByVal NumX As Integer, ByVal NumZ As Integer, ByVal Altitude As Single)
        For i As Integer = 0 To NumX
            For j As Integer = 0 To NumZ
                Vertices.Add(New Single() {X1 + (X2 - X1) * i / NumX, Altitude, Z1 + (Z2 - Z1) * j / NumZ, 0, 1, 0, CSng(i / NumX), CSng(j / NumZ), 0, 0, -1})
            Next
        Next
    End Sub

    Public Function GetVertexCount() As Integer
        Return Vertices.Count
    End Function

    Public Sub GetVertex(ByVal Index As Integer, ByRef x As Single, ByRef y As Single, ByRef z As Single, ByRef nx As Single, ByRef ny As Single, ByRef nz As Single, ByRef tu1 As Single, ByRef tv1 As Single, ByRef tu2 As Single, ByRef tv2 As Single, ByRef Color As Integer)
        Dim v As Single() = Vertices(Index)
        x = v(0) : y = v(1) : z = v(2) : nx = v(3) : ny = v(4) : nz = v(5)
        tu1 = v(6) : tv1 = v(7) : tu2 = v(8) : tv2 = v(9) : Color = CInt(v(10))
    End Sub

    Public Sub SetVertex(ByVal Index As Integer, ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal nx As Single, ByVal ny As Single, ByVal nz As Single, ByVal tu1 As Single, ByVal tv1 As Single, ByVal tu2 As Single, ByVal tv2 As Single, ByVal Color As Integer)
        Vertices(Index) = New Single() {x, y, z, nx, ny, nz, tu1, tv1, tu2, tv2, Color}
    End Sub

    Public Sub CreateSphere(ByVal Radius As Single, ByVal Slices As Integer, ByVal Stacks As Integer)
    End Sub

    Public Sub SetScale(ByVal x As Single, ByVal y As Single, ByVal z As Single)
    End Sub

    Public Sub SetRotation(ByVal x As Single, ByVal y As Single, ByVal z As Single)
    End Sub

    Public Sub SetMeshName(ByVal Name As String)
    End Sub

    Public Sub SetTexture(ByVal Texture As Integer)
    End Sub

    Public Sub SetTextureModEnable(ByVal Enable As Boolean)
    End Sub

    Public Sub SetTextureModTranslationScale(ByVal u As Single, ByVal v As Single)
    End Sub

    Public Sub SetMaterial(ByVal Material As Integer)
    End Sub

    Public Sub SetLightingMode(ByVal Mode As CONST_TV_LIGHTINGMODE)
    End Sub

    Public Sub SetCullMode(ByVal Mode As CONST_TV_CULLING)
    End Sub

    Public Sub SetBlendingMode(ByVal Mode As CONST_TV_BLENDINGMODE)
    End Sub

    Public Sub SetAlphaTest(ByVal Enable As Boolean, ByVal Reference As Integer)
    End Sub

    Public Sub Render()
    End Sub
End Class

Public Class TVActor
    Public Function Duplicate(Optional ByVal Name As String = "") As TVActor
        Return New TVActor
    End Function
End Class

Public Class TVScreen2DImmediate
End Class
