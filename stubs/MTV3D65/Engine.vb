' Stand-in for the MTV3D65 3D engine library: the engine, its factories and input. It draws
' nothing; it keeps the names and ids it hands out, the engine's clock and the keys held down.

''' <summary>What the engine's parts share: the named textures and lights and the debug file.</summary>
Friend Module EngineState
    Friend Textures As New Dictionary(Of String, Integer)
    Friend Lights As New Dictionary(Of String, Integer)
    Friend DebugFile As String

    ''' <summary>Appends a line to the debug file when a file the engine was asked for is not there.</summary>
    Friend Function Found(ByVal FileName As String) As Boolean
        If IO.File.Exists(FileName) Then Return True
        If DebugFile <> "" Then IO.File.AppendAllText(DebugFile, "File not found: " & FileName & Environment.NewLine)
        Return False
    End Function

    ''' <summary>Gives the name a new id, one above every id handed out so far, from 1.</summary>
    Friend Function Register(ByVal Names As Dictionary(Of String, Integer), ByVal Name As String) As Integer
        Dim ID As Integer = Names.Values.DefaultIfEmpty().Max() + 1
        Names(Name) = ID
        Return ID
    End Function

    ''' <summary>The id of a name, 0 for an unknown name.</summary>
    Friend Function Lookup(ByVal Names As Dictionary(Of String, Integer), ByVal Name As String) As Integer
        Dim ID As Integer
        Names.TryGetValue(Name, ID)
        Return ID
    End Function
End Module

Public Class TVEngine
    Private Clock As New Diagnostics.Stopwatch

    ''' <summary>
    ''' Ignores Handle and VSync and always returns True, whereas the library creates its rendering
    ''' device in that window.
    ''' </summary>
    Public Function Init3DWindowed(ByVal Handle As IntPtr, Optional ByVal VSync As Boolean = False) As Boolean
        Textures.Clear()
        Lights.Clear()
        Clock.Restart()
        Return True
    End Function

    Public Sub SetWatermarkParameters(ByVal Place As CONST_TV_WATERMARKPLACE, ByVal Alpha As Single)
    End Sub

    Public Sub SetDebugFile(ByVal FileName As String)
        DebugFile = FileName
    End Sub

    ''' <summary>Milliseconds since Init3DWindowed.</summary>
    Public Function TickCount() As Single
        Return Clock.ElapsedMilliseconds
    End Function

    ''' <summary>
    ''' Clear and RenderToScreen do nothing here, whereas the library clears the frame and then
    ''' shows what was rendered in the window.
    ''' </summary>
    Public Sub Clear()
    End Sub

    Public Sub RenderToScreen()
    End Sub
End Class

Public Class TVTextureFactory
    ''' <summary>Gives the texture a new id from 1 under its name; a missing file gives a blank texture.</summary>
    Public Function LoadTexture(ByVal FileName As String, Optional ByVal Name As String = "", Optional ByVal Width As Integer = -1, Optional ByVal Height As Integer = -1, Optional ByVal ColorKey As CONST_TV_COLORKEY = 0) As Integer
        ' Loads no image and ignores Width, Height and ColorKey, so the id depends only on Name.
        Found(FileName)
        Return Register(Textures, Name)
    End Function
End Class

Public Class TVGlobals
    Public Function TVColor(ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single) As TV_COLOR
        TVColor.r = r : TVColor.g = g : TVColor.b = b : TVColor.a = a
    End Function

    Public Function Vector(ByVal x As Single, ByVal y As Single, ByVal z As Single) As TV_3DVECTOR
        Vector.x = x : Vector.y = y : Vector.z = z
    End Function

    Public Function GetTex(ByVal Name As String) As Integer
        Return Lookup(Textures, Name)
    End Function

    Public Function GetLight(ByVal Name As String) As Integer
        Return Lookup(Lights, Name)
    End Function
End Class

Public Class TVLightEngine
    Public Function CreateLight(ByRef Light As TV_LIGHT, Optional ByVal Name As String = "") As Integer
        Return Register(Lights, Name)
    End Function

    Public Function CreatePointLight(ByVal Position As TV_3DVECTOR, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal Radius As Single, Optional ByVal Name As String = "", Optional ByVal Specular As Single = 0) As Integer
        Return Register(Lights, Name)
    End Function

    Public Sub SetLightProperties(ByVal Light As Integer, ByVal Managed As Boolean, ByVal CastShadows As Boolean, ByVal LightMaps As Boolean)
    End Sub
End Class

Public Class TVMaterialFactory
    Private Count As Integer

    ''' <summary>
    ''' Ignores Name and counts up from 1 per factory, so a material cannot be found again by its
    ''' name.
    ''' </summary>
    Public Function CreateMaterial(Optional ByVal Name As String = "") As Integer
        Count += 1
        Return Count
    End Function

    Public Sub SetAmbient(ByVal Material As Integer, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
    End Sub

    Public Sub SetDiffuse(ByVal Material As Integer, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
    End Sub

    Public Sub SetEmissive(ByVal Material As Integer, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
    End Sub

    Public Sub SetSpecular(ByVal Material As Integer, ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
    End Sub
End Class

''' <summary>Watches the program's own keyboard messages once Initialize has added it to the application.</summary>
Public Class TVInputEngine
    Implements IMessageFilter
    Private Held As New HashSet(Of Integer)

    Public Function Initialize() As Boolean
        Application.AddMessageFilter(Me)
        Return True
    End Function

    Public Function IsKeyPressed(ByVal Key As CONST_TV_KEY) As Boolean
        Return Held.Contains(Key)
    End Function

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        ' WM_KEYDOWN, WM_KEYUP, WM_SYSKEYDOWN and WM_SYSKEYUP.
        Select Case m.Msg
            Case &H100, &H104 : Held.Add(m.WParam.ToInt32)
            Case &H101, &H105 : Held.Remove(m.WParam.ToInt32)
        End Select
        Return False
    End Function
End Class

Public Class TVCamera
    Private Position As TV_3DVECTOR

    ''' <summary>
    ''' Neither the view frustum nor the rotation is kept, unlike the library's camera; only the
    ''' position is stored.
    ''' </summary>
    Public Sub SetViewFrustum(ByVal FOV As Single, ByVal FarPlane As Single)
    End Sub

    Public Sub SetPosition(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Position.x = x : Position.y = y : Position.z = z
    End Sub

    Public Function GetPosition() As TV_3DVECTOR
        Return Position
    End Function

    Public Sub SetRotation(ByVal x As Single, ByVal y As Single, ByVal z As Single)
    End Sub
End Class

Public Class TVScene
    Public Function CreateMeshBuilder(Optional ByVal Name As String = "") As TVMesh
        Return New TVMesh
    End Function

    Public Function CreateLandscape(Optional ByVal Name As String = "") As TVLandscape
        Return New TVLandscape
    End Function

    Public Function CreateBillboard(ByVal Texture As Integer, ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal Width As Single, ByVal Height As Single, Optional ByVal Name As String = "") As TVMesh
        CreateBillboard = New TVMesh
        CreateBillboard.SetPosition(x, y, z)
    End Function
End Class

Public Class TVAtmosphere
    Public Sub Fog_Enable(ByVal Enable As Boolean)
    End Sub

    Public Sub Fog_SetType(ByVal Fog As CONST_TV_FOG, ByVal FogType As CONST_TV_FOGTYPE)
    End Sub

    Public Sub Fog_SetParameters(ByVal FogStart As Single, ByVal FogEnd As Single, ByVal Density As Single)
    End Sub

    Public Sub SkySphere_Enable(ByVal Enable As Boolean)
    End Sub

    Public Sub SkySphere_SetRadius(ByVal Radius As Single)
    End Sub

    Public Sub SkySphere_SetPolyCount(ByVal PolyCount As Integer)
    End Sub

    Public Sub SkySphere_SetTexture(ByVal Texture As Integer)
    End Sub

    Public Sub SkySphere_Render()
    End Sub
End Class
