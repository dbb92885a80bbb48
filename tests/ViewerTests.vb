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
        ' Maps\basic.txt's flat base gives 0/5+3 = 3, which the start's (0, 1) offset leaves only in
        ' row 0; elsewhere it sets the base itself, 0.
        Assert.Equal(3, R.Land.GetLandHeight(10, 0))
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
        For X As Integer = 76 To 79
            For Z As Integer = 30 To 33
                Assert.Equal(13, R.Land.GetLandHeight(X, Z))
            Next
        Next
        Assert.Equal(cBuildings.E_BuildingType.BT_RS_Pillars, R.BuildMgr.Building(2).BuildingType)
        Assert.NotNull(R.BuildMgr.Building(2).Mesh)
        Assert.Equal(1, R.UnitMgr.NumberOfUnits)
        Assert.Equal(2, R.UnitMgr.Unit(1).PlayerID)
        Dim Shaman As TV_3DVECTOR = R.UnitMgr.Unit(1).Mesh.GetPosition
        Assert.Equal({14 * 256 + 540 - 40 * 16, 13, 50 * 16 + 64}, {Shaman.x, Shaman.y, Shaman.z})
    End Sub

End Class
