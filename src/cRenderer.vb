' Owns the 3D engine objects and the managers for sky, land, scenery objects, buildings and units,
' and drives them each frame. The constructor initialises the engine, creates the managers with
' this instance as their owner, shifts everything once by offset (0, 1) and starts the form's
' refresh timer. LoadMap flushes every manager, loads the map into the land, then builds objects,
' buildings and units from its records. Run works only while a map is loaded: it handles keys,
' then renders sky, land, units, objects and buildings in that order before presenting the frame.
Imports MTV3D65
Public Class cRenderer
    ''' <summary>
    ''' Startup folder with a trailing backslash (character 92).
    ''' </summary>
    Public BasePath As String = System.Windows.Forms.Application.StartupPath & Chr(92)
    ''' <summary>
    ''' Registry of template meshes by key; cObjects fills it when it is constructed and copies from
    ''' it when placing objects.
    ''' </summary>
    Public oManager As New ObjectManager
    Dim Dynamic As Boolean = True
    Public Engine As New TVEngine 'engine instance
    Public Camera As New TVCamera 'camera instance
    Public Scene As New TVScene 'Scene manager instance
    Public TextureFactory As New TVTextureFactory
    Public LightEngine As New TVLightEngine
    Public InputEngine As New TVInputEngine
    Public MaterialFactory As New TVMaterialFactory
    Public Globals As New TVGlobals
    Public Atmosphere As cAtmosphere
    Public Land As cLands
    Public Objs As cObjects
    Public BuildMgr As cBuildings
    Public UnitMgr As cUnits
    Dim rotating As Boolean

    Public Sub New(ByVal VP As IntPtr)
        MyBase.New() 'inherit from base class
        InitD3DEngine(VP)
        Atmosphere = New cAtmosphere(Me)
        ' Objs loads all model files in its constructor, so Scene and oManager must already exist;
        ' as field initialisers they do.
        Objs = New cObjects(Me)
        BuildMgr = New cBuildings(Me)
        UnitMgr = New cUnits(Me)
        Land = New cLands(Me)
        Atmosphere.CreateCloud()
        Land.OffsetLandPoints(0, 1)
        Objs.OffsetObjectPoints(0, 1)
        BuildMgr.OffsetBuildingPoints(0, 1)
        UnitMgr.OffsetUnitPoints(0, 1)
        My.Forms.Form1.RefreshTimer.Enabled = True
    End Sub
    ''' <summary>
    ''' A and D move along X, S and W along Z; ElseIf means A wins over D, and S over W, when both
    ''' are held. Each move is passed with the same arguments to land, objects, buildings and units
    ''' so that they stay in step.
    ''' </summary>
    Private Sub ProcessInput()
        If InputEngine.IsKeyPressed(CONST_TV_KEY.TV_KEY_A) Then 'UP
            Land.OffsetLandPoints(1, 0)
            Objs.OffsetObjectPoints(1, 0)
            BuildMgr.OffsetBuildingPoints(1, 0)
            UnitMgr.OffsetUnitPoints(1, 0)
        ElseIf InputEngine.IsKeyPressed(CONST_TV_KEY.TV_KEY_D) Then 'DOWN
            Land.OffsetLandPoints(2, 0)
            Objs.OffsetObjectPoints(2, 0)
            BuildMgr.OffsetBuildingPoints(2, 0)
            UnitMgr.OffsetUnitPoints(2, 0)
        End If
        If InputEngine.IsKeyPressed(CONST_TV_KEY.TV_KEY_S) Then 'LEFT
            Land.OffsetLandPoints(0, 1)
            Objs.OffsetObjectPoints(0, 1)
            BuildMgr.OffsetBuildingPoints(0, 1)
            UnitMgr.OffsetUnitPoints(0, 1)
        ElseIf InputEngine.IsKeyPressed(CONST_TV_KEY.TV_KEY_W) Then 'RIGHT
            Land.OffsetLandPoints(0, 2)
            Objs.OffsetObjectPoints(0, 2)
            BuildMgr.OffsetBuildingPoints(0, 2)
            UnitMgr.OffsetUnitPoints(0, 2)
        End If
    End Sub

    ''' <summary>
    ''' Loaded is cleared first, so Run stops drawing before the managers' contents are destroyed.
    ''' </summary>
    Public Sub FlushAll()
        Land.Loaded = False
        Objs.FlushAllObjects()
        BuildMgr.FlushAllBuildings()
        UnitMgr.FlushAllUnits()
        Land.FlushLand()
    End Sub

    Private Sub InitD3DEngine(ByVal VP As IntPtr)
        'Window or Full screen?
        Engine.Init3DWindowed(VP, True)

        'Set water mark 
        Engine.SetWatermarkParameters(CONST_TV_WATERMARKPLACE.TV_WATERMARK_BOTTOMRIGHT, 1.01)
        Engine.SetDebugFile(System.Windows.Forms.Application.StartupPath & "\DebugFile.txt")
        InputEngine.Initialize() ' Init our our mouse
    End Sub

    ''' <summary>
    ''' CreateObjectsInLevel reads the records that Land.LoadMap has just loaded, so the order of
    ''' these calls matters.
    ''' </summary>
    Public Sub LoadMap(ByVal fn As String)
        FlushAll()
        Land.LoadMap(fn)
        Objs.CreateObjectsInLevel()

    End Sub

    Public Sub Run()
        If Land.Loaded = True Then
            ProcessInput()
            'Begin the direct3D Scene
            Engine.Clear()
            'sky and fog
            Atmosphere.SkyRender()
            Land.Render()
            UnitMgr.Render()
            Objs.render()
            BuildMgr.Render()
            Engine.RenderToScreen()

        End If
    End Sub

End Class
