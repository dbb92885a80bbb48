Public Class ViewerTests
    Inherits Viewer

    <Fact>
    Public Sub StartBuildsTheScene()
        Assert.True(F.RefreshTimer.Enabled)
        For Each Name As String In Split("Tree1 Tree6 Tree10 Tree14 Tree15 Tree16 Trees1 Trees2 Trees3 Trees11 Trees12 Trees13 sHead2 sHead3 sHead4 sHead5 ShpBase1 ShpBase2 ShpBase3 Temple Library Prison Defend Warevault Druidhut Fwtrainbase pillar1 pillar2 pillar3 pillar4 pillar5 pillar6 Boat Balloon Shaman Brave Warrior Priest Firewarrior Spy Catapult Pyro Boulder LandBrigde Swamp")
            Assert.NotNull(R.oManager.GetObject(Name))
        Next
        Assert.NotEqual(0, R.Globals.GetTex("m_wildman"))
        For Owner As Integer = 0 To 3
            For Each Name As String In Split("p_firewarrior p_brave p_warrior p_priest p_spy p_shaman")
                Assert.NotEqual(0, R.Globals.GetTex(Name & R.Objs.Owner(Owner)))
            Next
        Next
        ' Maps\basic.txt's flat base gives 0/5+3 = 3, and the start's (0, 1) offset then sets every
        ' cell, row 0 too, to the base itself, 0.
        Assert.Equal(0, R.Land.GetLandHeight(10, 0))
        Assert.Equal(0, R.Land.GetLandHeight(10, 10))
    End Sub

    <Fact>
    Public Sub LevelWithBuildingsAndShamanLoads()
        ' A small hut of owner 1 and a shaman of owner 2 on ground of height 60/6+3 = 13.
        Load(Level(Function(i, j) 60S, Entry(1, 2, 1, 100, 60), Entry(7, 1, 2, 40, 50)))
        Assert.Equal(2, R.BuildMgr.NumberOfBuildings)
        ' Hut cell X = 127 - CInt(100/2 - 2) - 3 = 76, Z = CInt(60/2 - 2) + 2 = 30, 3 by 3 cells.
        Dim Hut As TV_3DVECTOR = R.BuildMgr.Building(1).Mesh.GetPosition
        Assert.Equal({76 * 32 + 48, 13, 30 * 32 + 48}, {Hut.x, Hut.y, Hut.z})
        Assert.Equal(cBuildings.E_BuildingType.BT_RS_Pillars, R.BuildMgr.Building(2).BuildingType)
        Assert.NotNull(R.BuildMgr.Building(2).Mesh)
        Assert.Equal(1, R.UnitMgr.NumberOfUnits)
        Assert.Equal(2, R.UnitMgr.Unit(1).PlayerID)
        Dim Shaman As TV_3DVECTOR = R.UnitMgr.Unit(1).Mesh.GetPosition
        Assert.Equal({14 * 256 + 540 - 40 * 16, 13, 50 * 16 + 64}, {Shaman.x, Shaman.y, Shaman.z})
    End Sub

    <Fact>
    Public Sub LoadPlacesTerrainAndEntries()
        ' Cell (5, 7) is 0, the rest 60: 60/6+3 = 13. Two lone zero bytes stand between entries.
        Load(Level(Function(i, j) If(i = 5 And j = 7, 0S, 60S), Entry(1, 5, 0, 100, 60), New Byte() {0}, New Byte() {0}, Entry(9, 5, 0, 80, 40), Entry(2, 1, 1, 40, 20)))
        Assert.True(R.Land.Loaded)
        Assert.Equal(-36, R.Land.GetLandHeight(5, 7))
        Assert.Equal(13, R.Land.GetLandHeight(7, 5))
        Assert.Equal(3, R.Land.UnitCount)
        Assert.Equal(9, R.Land.Unit(1).UnitID)
        Assert.Equal(2, R.Objs.NumObj)
        Assert.Equal(cObjects.E_ObjectType.OT_Tree, R.Objs.Obj(1).ObjectType)
        Assert.Equal(cObjects.E_ObjectType.OT_StoneHead, R.Objs.Obj(2).ObjectType)
        ' X is mirrored against the land width, 14 chunks of 256.
        Dim Tree As TV_3DVECTOR = R.Objs.Obj(1).Mesh.GetPosition
        Assert.Equal({3584 + 470 - 100 * 16, 13, 60 * 16}, {Tree.x, Tree.y, Tree.z})
        Dim Head As TV_3DVECTOR = R.Objs.Obj(2).Mesh.GetPosition
        Assert.Equal({3584 + 470 - 80 * 16, 13, 40 * 16}, {Head.x, Head.y, Head.z})
        Assert.Equal(1, R.UnitMgr.NumberOfUnits)
        Dim Brave As TV_3DVECTOR = R.UnitMgr.Unit(1).Mesh.GetPosition
        Assert.Equal({3584 + 540 - 40 * 16, 13, 20 * 16 + 64}, {Brave.x, Brave.y, Brave.z})
    End Sub

    <Fact>
    Public Sub EntriesTakeTheirOwnTemplates()
        ' Templates told apart by the floor grids they hold: n by 1 cells give (n + 1) * 2 vertices.
        Dim Names As String() = {"BuildingCol_WTrain" & R.Objs.Owner(0), "BuildingCol_BoatHut" & R.Objs.Owner(0), "BuildingCol_BalloonHut" & R.Objs.Owner(0), "sHead2", "Tree14"}
        R.oManager = New ObjectManager
        For n As Integer = 1 To Names.Length
            Dim Template As TVMesh = R.Scene.CreateMeshBuilder
            Template.AddFloorGrid(0, 0, 0, 1, 1, n, 1, 0)
            R.oManager.AddObject(Names(n - 1), Template)
        Next
        ' A warrior training, a boat hut, a balloon hut and a stone head.
        Load(Level(Function(i, j) 60S, Entry(7, 2, 0, 100, 60), Entry(13, 2, 0, 60, 60), Entry(15, 2, 0, 100, 20), Entry(9, 5, 0, 80, 40)))
        Assert.Equal({4, 6, 8, 10}, R.BuildMgr.Building.Skip(1).Select(Function(b) b.Mesh.GetVertexCount).Concat({R.Objs.Obj(1).Mesh.GetVertexCount}))
    End Sub

    <Fact>
    Public Sub CancelledDialogLoadsNothing()
        Load("")
        Tick()
        Assert.False(R.Land.Loaded)
        Assert.Equal(0, R.Land.UnitCount)
        Assert.Equal(0, R.Objs.NumObj)
    End Sub

    <Fact>
    Public Sub LoadingAnotherLevelReplacesTheFirst()
        Load(Level(Function(i, j) 60S, Entry(1, 5, 0, 100, 60), Entry(2, 1, 1, 30, 20), Entry(1, 2, 0, 100, 60)))
        Dim First As TVMesh() = {R.Objs.Obj(1).Mesh, R.UnitMgr.Unit(1).Mesh, R.BuildMgr.Building(1).Mesh}
        Load(Level(Function(i, j) 60S, Entry(9, 5, 0, 80, 40), Entry(54, 7, 0, 30, 20)))
        For Each Mesh As TVMesh In First
            Assert.Equal(New TV_3DVECTOR, Mesh.GetPosition)
        Next
        Assert.Equal(2, R.Land.UnitCount)
        Assert.Equal(1, R.Objs.NumObj)
        Assert.Equal(cObjects.E_ObjectType.OT_StoneHead, R.Objs.Obj(1).ObjectType)
        Assert.Equal(0, R.BuildMgr.NumberOfBuildings)
        Assert.Equal(1, R.UnitMgr.NumberOfUnits)
        Assert.Equal(8, R.UnitMgr.Unit(1).PlayerID)
    End Sub

    <Fact>
    Public Sub HeldKeysScrollTerrainAndMeshesOneCell()
        ' Cell i is 13 + i high, but for cells (5, 7) and (127, 9), which sink to -36.
        Load(Level(Function(i, j) If((i = 5 And j = 7) Or (i = 127 And j = 9), 0S, CShort(60 + 6 * i)), Entry(1, 5, 0, 100, 60), Entry(2, 1, 1, 30, 20), Entry(1, 2, 0, 100, 60)))
        Dim Meshes As TVMesh() = {R.Objs.Obj(1).Mesh, R.UnitMgr.Unit(1).Mesh, R.BuildMgr.Building(1).Mesh}
        Dim Before As TV_3DVECTOR() = Meshes.Select(Function(m) m.GetPosition).ToArray
        ' A beats D and S beats W: one cell up in X and in Z.
        Hold(True, Keys.A, Keys.D, Keys.S, Keys.W)
        Tick()
        Assert.Equal(-36, R.Land.GetLandHeight(6, 8))
        Assert.Equal(13 + 4, R.Land.GetLandHeight(5, 7))
        ' Scrolling wraps with period 128: cell 127 comes to cell 0.
        Assert.Equal(-36, R.Land.GetLandHeight(0, 10))
        For n As Integer = 0 To 2
            Dim P As TV_3DVECTOR = Meshes(n).GetPosition
            Assert.Equal({Before(n).x + 32, R.Land.Landscape.GetHeight(P.x, P.z), Before(n).z + 32}, {P.x, P.y, P.z})
        Next
        ' D and W alone scroll back.
        Hold(False, Keys.A, Keys.S)
        Tick()
        Assert.Equal(-36, R.Land.GetLandHeight(5, 7))
        For n As Integer = 0 To 2
            Assert.Equal({Before(n).x, Before(n).z}, {Meshes(n).GetPosition.x, Meshes(n).GetPosition.z})
        Next
    End Sub

    <Fact>
    Public Sub FramesWaitForALevelThenRunWhole()
        Hold(True, Keys.A)
        Tick()
        Assert.Equal(0, R.Land.ScrollX)
        Assert.Equal(0, R.Land.GetLandHeight(10, 10))
        Load(Level(Function(i, j) 60S, Entry(1, 5, 0, 100, 60), Entry(9, 5, 0, 80, 40), Entry(2, 1, 1, 30, 20), Entry(7, 1, 2, 40, 50)))
        For n As Integer = 1 To 3
            Tick()
        Next
        Assert.Equal(3, R.Land.ScrollX)
    End Sub

    <Fact>
    Public Sub UnitOwnerRules()
        ' Braves of owners 4 and 3, and wild men of both kinds with owners 2 and 5.
        Load(Level(Function(i, j) 60S, Entry(2, 1, 4, 30, 20), Entry(2, 1, 3, 30, 20), Entry(54, 7, 2, 30, 20), Entry(1, 1, 5, 30, 20)))
        Assert.Equal(3, R.UnitMgr.NumberOfUnits)
        Assert.Equal({3, 8, 8}, R.UnitMgr.Unit.Skip(1).Select(Function(u) u.PlayerID))
    End Sub

    <Fact>
    Public Sub BuildingPlacementAndFlattening()
        ' A hut at (101, 61) and a tower at (61, 41); CInt rounds halves to even, 48.5 to 48 and 28.5
        ' to 28. The hut's far corner (79, 33) is 120/6+3 = 23 high; the tower's, (97, 21), is -36.
        Load(Level(Function(i, j) If(i = 79 And j = 33, 120S, If(i = 97 And j = 21, 0S, 60S)), Entry(1, 2, 0, 101, 61), Entry(4, 2, 0, 61, 41)))
        Dim Hut As cBuildings.Buildings_S = R.BuildMgr.Building(1)
        Assert.Equal({127 - 48 - 3, 28 + 2}, {Hut.X, Hut.Z})
        Assert.Equal({76 * 32 + 48, 23, 30 * 32 + 48}, {Hut.Mesh.GetPosition.x, Hut.Mesh.GetPosition.y, Hut.Mesh.GetPosition.z})
        For X As Integer = 76 To 79
            For Z As Integer = 30 To 33
                Assert.Equal(23, R.Land.GetLandHeight(X, Z))
            Next
        Next
        ' A negative far-corner height becomes 2.
        Dim Tower As cBuildings.Buildings_S = R.BuildMgr.Building(2)
        Assert.Equal({96, 20}, {Tower.X, Tower.Z})
        Assert.Equal(2, Tower.Mesh.GetPosition.y)
        Assert.Equal(2, R.Land.GetLandHeight(96, 20))
        Assert.Equal(13, R.Land.GetLandHeight(95, 20))
    End Sub

End Class
