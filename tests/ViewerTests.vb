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

End Class
