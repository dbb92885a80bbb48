' Keeps a table of placed scenery meshes, numbered from 1, and the template meshes they are copied
' from. The constructor loads each model file once and registers it under a text key in the
' renderer's object manager. CreateObjectsInLevel then walks the loaded map's unit records:
' scenery goes to CreateObject, which takes a slot from GetFreeObjectID, gives it a template mesh
' and places it on the terrain, while buildings and units go to the renderer's building and unit
' managers. OffsetObjectPoints shifts every placed mesh by one grid cell with wraparound, render
' draws each slot in use, and FlushAllObjects empties the table before a new map.
Imports MTV3D65
Public Class cObjects
    ''' <summary>
    ''' Values run 0 to 2 and then restart at 4 because of the explicit value, so OT_Grass is 5,
    ''' OT_StoneHead 6, OT_Unit 7 and OT_Vehicle 8, and nothing is 3.
    ''' </summary>
    Public Enum E_ObjectType
        OT_None
        OT_Tree
        OT_WoodPile
        OT_Building = 4
        OT_Grass
        OT_StoneHead
        OT_Unit
        OT_Vehicle

    End Enum
    ''' <summary>
    ''' CreateObject picks the template from this: for trees Type1, Type2 and Type3 give Tree1,
    ''' Tree6 and Tree10, and for stone heads only Type1 is handled.
    ''' </summary>
    Public Enum E_ObjectSubType
        OST_Type1
        OST_Type2
        OST_Type3
        OST_Type4
    End Enum
    ''' <summary>
    ''' One placed object. X and Z hold the grid values passed to CreateObject, while the mesh
    ''' itself holds the world position derived from them; Free marks a slot that GetFreeObjectID
    ''' may hand out again.
    ''' </summary>
    Structure Objects_S

        Dim ObjectType As E_ObjectType
        Dim ObjectSubType As E_ObjectSubType
        Dim Mesh As TVMesh
        Dim Size As Integer
        Dim X As Integer
        Dim Z As Integer
        Dim Free As Boolean
        ''' <summary>
        ''' Added to the sampled ground height when CreateObject places the mesh; each branch that
        ''' sets it uses 0.
        ''' </summary>
        Dim MeshSize As Integer 'Sizes vary depended on type of object
        Dim BaseScale As Single 'Sizes vary depended on type of object
        Dim PointPos3D As TV_3DVECTOR
        Dim StoneID As Integer 'ObjectType=OT_StoneHead
    End Structure
    ''' <summary>
    ''' Nothing until the first object is created. Slot 0 is never used, because GetFreeObjectID
    ''' hands out indexes from 1.
    ''' </summary>
    Public Obj() As Objects_S
    ''' <summary>
    ''' Highest slot handed out; the scan loops run 1 To NumObj. FlushAllObjects resets it to 0
    ''' without resizing Obj.
    ''' </summary>
    Public NumObj As Integer
    ''' <summary>
    ''' Model paths indexed by owner number 0 to 3, stored without BasePath in front.
    ''' </summary>
    Public Owner(3) As String
    Dim boss As cRenderer

    ''' <summary>
    ''' boss must be stored before LoadGameObjects runs, since that method builds meshes through
    ''' boss.Scene and registers them with boss.oManager.
    ''' </summary>
    Public Sub New(ByVal myboss As cRenderer)
        'Set Ownership values.
        boss = myboss
        LoadGameObjects()
        Owner(0) = "\Objects\Totem1.x" 'This is the "no" owner "default".
        Owner(1) = "\Objects\Totem2.x" 'This is the red owner.
        Owner(2) = "\Objects\Totem3.x" 'This is the blue owner.
        Owner(3) = "\Objects\Totem4.x" 'This is the yellow owner.
    End Sub

    ''' <summary>
    ''' Creates 45 empty meshes, fills each from a model file under BasePath and registers them by
    ''' key. The local array lives only for this call; the meshes stay reachable through their keys,
    ''' which CreateObject later looks up.
    ''' </summary>
    Public Sub LoadGameObjects()
        Dim i As Integer
        Dim TempMeshAry(44) As TVMesh
        For i = 0 To 44
            TempMeshAry(i) = boss.Scene.CreateMeshBuilder
        Next
        TempMeshAry(0).LoadXFile(boss.BasePath & "\trees\tree1\tree1.x")
        TempMeshAry(1).LoadXFile(boss.BasePath & "\trees\tree6\tree6.x")
        TempMeshAry(2).LoadXFile(boss.BasePath & "\trees\tree10\tree10.x")
        TempMeshAry(3).LoadXFile(boss.BasePath & "\trees\tree14\tree14.x")
        TempMeshAry(4).LoadXFile(boss.BasePath & "\trees\tree15\tree15.x")
        TempMeshAry(5).LoadXFile(boss.BasePath & "\trees\tree16\tree16.x")
        TempMeshAry(6).LoadXFile(boss.BasePath & "\trees\Trees12\tree12_1.x")
        TempMeshAry(7).LoadXFile(boss.BasePath & "\trees\Trees12\tree12_2.x")
        TempMeshAry(8).LoadXFile(boss.BasePath & "\trees\Trees12\tree12_3.x")
        TempMeshAry(9).LoadXFile(boss.BasePath & "\trees\Trees23\tree23_1.x")
        TempMeshAry(10).LoadXFile(boss.BasePath & "\trees\Trees23\tree23_2.x")
        TempMeshAry(11).LoadXFile(boss.BasePath & "\trees\Trees23\tree23_3.x")

        TempMeshAry(12).LoadXFile(boss.BasePath & "\StoneHeads\Head2\Head2.x")
        TempMeshAry(13).LoadXFile(boss.BasePath & "\StoneHeads\Head3\Head3.x")
        TempMeshAry(14).LoadXFile(boss.BasePath & "\StoneHeads\Head4\Head4.x")
        TempMeshAry(15).LoadXFile(boss.BasePath & "\StoneHeads\Head5\Head5.x")
        'Buildings
        TempMeshAry(16).LoadXFile(boss.BasePath & "\buildings\buildp2s\buildp2s.x")
        TempMeshAry(17).LoadXFile(boss.BasePath & "\buildings\buildp2m\buildp2m.x")
        TempMeshAry(18).LoadXFile(boss.BasePath & "\buildings\buildp2l\buildp2l.x")
        TempMeshAry(19).LoadXFile(boss.BasePath & "\buildings\buildtp2\buildtp2.x")
        TempMeshAry(20).LoadXFile(boss.BasePath & "\buildings\buildlp2\buildlp2.x")
        TempMeshAry(21).LoadXFile(boss.BasePath & "\buildings\buildprp2\buildprp2.x")
        TempMeshAry(22).LoadXFile(boss.BasePath & "\buildings\buildip2\buildip2.x")
        TempMeshAry(23).LoadXFile(boss.BasePath & "\buildings\buildea\buildea.x")
        TempMeshAry(24).LoadXFile(boss.BasePath & "\buildings\builded\builded.x")
        TempMeshAry(25).LoadXFile(boss.BasePath & "\buildings\buildfw\buildfw.x")
        TempMeshAry(26).LoadXFile(boss.BasePath & "\buildings\pillar\pillar.x")
        TempMeshAry(27).LoadXFile(boss.BasePath & "\buildings\buildhp\buildhp.x")
        TempMeshAry(28).LoadXFile(boss.BasePath & "\buildings\buildwp\buildwp.x")

        TempMeshAry(29).LoadXFile(boss.BasePath & "\ship\ship1.x")
        TempMeshAry(30).LoadXFile(boss.BasePath & "\balloon\balloon1.x")

        'Units
        TempMeshAry(31).LoadXFile(boss.BasePath & "\units\shaman\model\shaman.x")
        TempMeshAry(32).LoadXFile(boss.BasePath & "\units\Brave\model\brave.x")
        TempMeshAry(33).LoadXFile(boss.BasePath & "\units\Warrior\model\warrior.x")
        TempMeshAry(34).LoadXFile(boss.BasePath & "\units\Priest\model\priest.x")
        TempMeshAry(35).LoadXFile(boss.BasePath & "\units\Firewarrior\model\firewarrior.x")
        TempMeshAry(36).LoadXFile(boss.BasePath & "\units\Spy\model\spymale.x")
        'Vehicles
        TempMeshAry(37).LoadXFile(boss.BasePath & "\Vehicles\Catapult\catapult.x")
        'Magic
        TempMeshAry(38).LoadXFile(boss.BasePath & "\spells\pyro\pyro.x")
        TempMeshAry(39).LoadXFile(boss.BasePath & "\spells\BoulderAnim.x")
        TempMeshAry(40).LoadXFile(boss.BasePath & "\Vehicles\Catapult\catapult.x")
        TempMeshAry(41).LoadXFile(boss.BasePath & "\Spells\Pyro\pyro.x")
        TempMeshAry(42).LoadXFile(boss.BasePath & "\Spells\BoulderAnim.x")
        TempMeshAry(43).LoadXFile(boss.BasePath & "\Spells\Landbridge\landbridge.x")
        TempMeshAry(44).LoadXFile(boss.BasePath & "\Spells\Swamp\swamp.x")
        ' These strings are the lookup keys. The mesh each one gets is fixed by the array index,
        ' not by the key text. No model is loaded for pillar4 to pillar6, which keep 29 to 31, and
        ' the loads at 37 to 39 repeat those at 40 to 42 under no key.
        boss.oManager.AddObject("Tree1", TempMeshAry(0))
        boss.oManager.AddObject("Tree6", TempMeshAry(1))
        boss.oManager.AddObject("Tree10", TempMeshAry(2))
        boss.oManager.AddObject("Tree14", TempMeshAry(3))
        boss.oManager.AddObject("Tree15", TempMeshAry(4))
        boss.oManager.AddObject("Tree16", TempMeshAry(5))
        boss.oManager.AddObject("Trees1", TempMeshAry(6))
        boss.oManager.AddObject("Trees2", TempMeshAry(7))
        boss.oManager.AddObject("Trees3", TempMeshAry(8))
        boss.oManager.AddObject("Trees11", TempMeshAry(9))
        boss.oManager.AddObject("Trees12", TempMeshAry(10))
        boss.oManager.AddObject("Trees13", TempMeshAry(11))
        boss.oManager.AddObject("sHead2", TempMeshAry(12))
        boss.oManager.AddObject("sHead3", TempMeshAry(13))
        boss.oManager.AddObject("sHead4", TempMeshAry(14))
        boss.oManager.AddObject("sHead5", TempMeshAry(15))
        'Buildings
        boss.oManager.AddObject("ShpBase1", TempMeshAry(16))
        boss.oManager.AddObject("ShpBase2", TempMeshAry(17))
        boss.oManager.AddObject("ShpBase3", TempMeshAry(18))
        boss.oManager.AddObject("Temple", TempMeshAry(19))
        boss.oManager.AddObject("Library", TempMeshAry(20))
        boss.oManager.AddObject("Prison", TempMeshAry(21))
        boss.oManager.AddObject("Defend", TempMeshAry(22))
        boss.oManager.AddObject("Warevault", TempMeshAry(23))
        boss.oManager.AddObject("Druidhut", TempMeshAry(24))
        boss.oManager.AddObject("Fwtrainbase", TempMeshAry(25))
        boss.oManager.AddObject("pillar1", TempMeshAry(26))
        boss.oManager.AddObject("pillar2", TempMeshAry(27))
        boss.oManager.AddObject("pillar3", TempMeshAry(28))
        ' As a result pillar4 and pillar5 share the meshes registered below as Boat and Balloon,
        ' and pillar6 shares the Shaman mesh.
        boss.oManager.AddObject("pillar4", TempMeshAry(29))
        boss.oManager.AddObject("pillar5", TempMeshAry(30))
        boss.oManager.AddObject("pillar6", TempMeshAry(31))
        'Vehicles
        boss.oManager.AddObject("Boat", TempMeshAry(29))
        boss.oManager.AddObject("Balloon", TempMeshAry(30))
        'Units
        boss.oManager.AddObject("Shaman", TempMeshAry(31))
        boss.oManager.AddObject("Brave", TempMeshAry(32))
        boss.oManager.AddObject("Warrior", TempMeshAry(33))
        boss.oManager.AddObject("Priest", TempMeshAry(34))
        boss.oManager.AddObject("Firewarrior", TempMeshAry(35))
        boss.oManager.AddObject("Spy", TempMeshAry(36))
        'Spells
        boss.oManager.AddObject("Catapult", TempMeshAry(40))
        boss.oManager.AddObject("Pyro", TempMeshAry(41))
        boss.oManager.AddObject("Boulder", TempMeshAry(42))
        boss.oManager.AddObject("LandBrigde", TempMeshAry(43))
        boss.oManager.AddObject("Swamp", TempMeshAry(44))
        ' Only the local references are cleared; the object manager keeps the meshes registered
        ' above.
        For i = 0 To 44
            TempMeshAry(i) = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Destroys the mesh of each slot from 1 to NumObj and marks the slot Free, so render skips it;
    ''' slots without a mesh are left as they are. Obj keeps its length here, and is only cut back
    ''' on the next GetFreeObjectID call.
    ''' </summary>
    Public Sub FlushAllObjects()
        Dim ObjCount As Integer
        For ObjCount = 1 To NumObj
            If Not Obj(ObjCount).Mesh Is Nothing Then
                Obj(ObjCount).Mesh.Destroy()
                Obj(ObjCount).Mesh = Nothing
                Obj(ObjCount).Free = True
            End If
        Next ObjCount
        NumObj = 0
    End Sub

    ''' <summary>
    ''' Reads each unit record of the loaded map and dispatches on UnitID2, then on UnitID. Each
    ''' test is a separate If, and the values tested do not overlap, so a record matches at most one
    ''' branch; records with other values create nothing. Must run after the land is loaded, since
    ''' it reads boss.Land's units and CreateObject samples the terrain height.
    ''' </summary>
    Public Sub CreateObjectsInLevel()
        'Objects aka trees/rocks/grass.
        ' ID1=2 --> Scenery  ObjID=5
        ' -------------------------
        ' Unit.UnitID = "0" Rock artwork Tree
        ' Unit.UnitID = "1" Rock artwork Tree
        ' Unit.UnitID = "2" Jungle Tree
        ' Unit.UnitID = "3" Same as 2 but a bit bigger?
        ' Unit.UnitID = "4" Same as 2 but with standing stones carved on it!
        ' Unit.UnitID = "5" Same as 0 but with a door and what looks like a lantern!
        ' Unit.UnitID = "6" Tree
        ' Unit.UnitID = "7" Another rock
        ' Unit.UnitID = "8" Another rock
        ' Unit.UnitID = "9" Carved Head

        ' ID1=4 --> Wilddoggies  ObjID ?
        ' -------------------------
        ' Unit.UnitID = "0" wildog normal
        ' Unit.UnitID = "1" wildog spy
        ' Unit.UnitID = "2" wildog priestess
        ' Unit.UnitID = "3" wildog warrior
        ' Unit.UnitID = "4" wildog firewarrior

        ' ID1=6 --> Wilddoggies  ObjID ?
        ' -------------------------
        ' Unit.UnitID = "48" LandBridge
        ' Unit.UnitID = "49" SwampBridge
        ' Unit.UnitID = "54" Wild man
        Dim i As Integer
        For i = 0 To boss.Land.UnitCount - 1
            ' Scenery: UnitIDs 1, 5 and 6 give a Type1 tree, 2 and 4 a Type2 tree, and 9 a stone
            ' head; 0, 3, 7 and 8 place nothing.
            If boss.Land.Unit(i).UnitID2 = 5 Then

                'Tree
                If boss.Land.Unit(i).UnitID = 1 Or boss.Land.Unit(i).UnitID = 6 Or boss.Land.Unit(i).UnitID = 5 Then
                    CreateObject(E_ObjectType.OT_Tree, E_ObjectSubType.OST_Type1, boss.Land.Unit(i).PositionX, boss.Land.Unit(i).PositionY, boss.Land.Unit(i).Direction)
                End If

                If boss.Land.Unit(i).UnitID = 2 Or boss.Land.Unit(i).UnitID = 4 Then
                    CreateObject(E_ObjectType.OT_Tree, E_ObjectSubType.OST_Type2, boss.Land.Unit(i).PositionX, boss.Land.Unit(i).PositionY, boss.Land.Unit(i).Direction)
                End If
                If boss.Land.Unit(i).UnitID = 9 Then
                    ' The trailing 0 is stored as the stone's StoneID; the other CreateObject
                    ' calls here leave it at -1.
                    CreateObject(E_ObjectType.OT_StoneHead, E_ObjectSubType.OST_Type1, boss.Land.Unit(i).PositionX, boss.Land.Unit(i).PositionY, boss.Land.Unit(i).Direction, 0)
                End If

            End If
            ' UnitID 48 is placed as a Type1 tree, and 54 becomes a wild man given owner 8 rather
            ' than the record's UnitPlayer.
            If boss.Land.Unit(i).UnitID2 = 7 Then
                If boss.Land.Unit(i).UnitID = 48 Then CreateObject(E_ObjectType.OT_Tree, E_ObjectSubType.OST_Type1, boss.Land.Unit(i).PositionX, boss.Land.Unit(i).PositionY, boss.Land.Unit(i).Direction)
                If boss.Land.Unit(i).UnitID = 54 Then boss.UnitMgr.CreateUnit(cUnits.E_UnitTypes.U_WILDMAN, boss.Land.Unit(i).PositionX, boss.Land.Unit(i).PositionY, 8, False, -1)

            End If

            ' Building records pass half the map position minus 2 as the building's coordinates,
            ' with the record's player as owner. CInt rounds halves to even: PositionX 100 gives
            ' 48, PositionX 5 gives 0.5 which becomes 0, and 7 gives 1.5 which becomes 2.
            If boss.Land.Unit(i).UnitID2 = 2 Then
                If boss.Land.Unit(i).UnitID = 1 Then boss.BuildMgr.CreateBuilding(cBuildings.E_BuildingType.BT_SmallHut, CInt(boss.Land.Unit(i).PositionX / 2 - 2), CInt(boss.Land.Unit(i).PositionY / 2 - 2), boss.Land.Unit(i).UnitPlayer, 0)
                If boss.Land.Unit(i).UnitID = 2 Then boss.BuildMgr.CreateBuilding(cBuildings.E_BuildingType.BT_MediumHut, CInt(boss.Land.Unit(i).PositionX / 2 - 2), CInt(boss.Land.Unit(i).PositionY / 2 - 2), boss.Land.Unit(i).UnitPlayer, 0)
                If boss.Land.Unit(i).UnitID = 3 Then boss.BuildMgr.CreateBuilding(cBuildings.E_BuildingType.BT_LargeHut, CInt(boss.Land.Unit(i).PositionX / 2 - 2), CInt(boss.Land.Unit(i).PositionY / 2 - 2), boss.Land.Unit(i).UnitPlayer, 0)
                If boss.Land.Unit(i).UnitID = 4 Then boss.BuildMgr.CreateBuilding(cBuildings.E_BuildingType.BT_Tower, CInt(boss.Land.Unit(i).PositionX / 2 - 2), CInt(boss.Land.Unit(i).PositionY / 2 - 2), boss.Land.Unit(i).UnitPlayer, 0)
                If boss.Land.Unit(i).UnitID = 5 Then boss.BuildMgr.CreateBuilding(cBuildings.E_BuildingType.BT_Temple, CInt(boss.Land.Unit(i).PositionX / 2 - 2), CInt(boss.Land.Unit(i).PositionY / 2 - 2), boss.Land.Unit(i).UnitPlayer, 0)
                If boss.Land.Unit(i).UnitID = 6 Then boss.BuildMgr.CreateBuilding(cBuildings.E_BuildingType.BT_SpyTrain, CInt(boss.Land.Unit(i).PositionX / 2 - 2), CInt(boss.Land.Unit(i).PositionY / 2 - 2), boss.Land.Unit(i).UnitPlayer, 0)
                If boss.Land.Unit(i).UnitID = 7 Then boss.BuildMgr.CreateBuilding(cBuildings.E_BuildingType.BT_WTrain, CInt(boss.Land.Unit(i).PositionX / 2 - 2), CInt(boss.Land.Unit(i).PositionY / 2 - 2), boss.Land.Unit(i).UnitPlayer, 0)
                If boss.Land.Unit(i).UnitID = 8 Then boss.BuildMgr.CreateBuilding(cBuildings.E_BuildingType.BT_FWTrain, CInt(boss.Land.Unit(i).PositionX / 2 - 2), CInt(boss.Land.Unit(i).PositionY / 2 - 2), boss.Land.Unit(i).UnitPlayer, 0)
                If boss.Land.Unit(i).UnitID = 13 Then boss.BuildMgr.CreateBuilding(cBuildings.E_BuildingType.BT_BoatHut, CInt(boss.Land.Unit(i).PositionX / 2 - 2), CInt(boss.Land.Unit(i).PositionY / 2 - 2), boss.Land.Unit(i).UnitPlayer, 0)
                If boss.Land.Unit(i).UnitID = 15 Then boss.BuildMgr.CreateBuilding(cBuildings.E_BuildingType.BT_BalloonHut, CInt(boss.Land.Unit(i).PositionX / 2 - 2), CInt(boss.Land.Unit(i).PositionY / 2 - 2), boss.Land.Unit(i).UnitPlayer, 0)
                If boss.Land.Unit(i).UnitID = 18 Then boss.BuildMgr.CreateBuilding(cBuildings.E_BuildingType.BT_Valut, CInt(boss.Land.Unit(i).PositionX / 2 - 2), CInt(boss.Land.Unit(i).PositionY / 2 - 2), boss.Land.Unit(i).UnitPlayer, 0)
                If boss.Land.Unit(i).UnitID = 19 Then boss.BuildMgr.CreateBuilding(cBuildings.E_BuildingType.BT_Prison, CInt(boss.Land.Unit(i).PositionX / 2 - 2), CInt(boss.Land.Unit(i).PositionY / 2 - 2), boss.Land.Unit(i).UnitPlayer, 0)
            End If
            If boss.Land.Unit(i).UnitID2 = 1 Then
                ' UnitID 7 creates both a pillars building at the halved position and a shaman at
                ' the full position, for the same player.
                If boss.Land.Unit(i).UnitID = 7 Then
                    boss.BuildMgr.CreateBuilding(cBuildings.E_BuildingType.BT_RS_Pillars, CInt(boss.Land.Unit(i).PositionX / 2 - 2), CInt(boss.Land.Unit(i).PositionY / 2 - 2), boss.Land.Unit(i).UnitPlayer, 0)
                    boss.UnitMgr.CreateUnit(cUnits.E_UnitTypes.U_SHAMAN, boss.Land.Unit(i).PositionX, boss.Land.Unit(i).PositionY, boss.Land.Unit(i).UnitPlayer, False, -1)
                End If
                If boss.Land.Unit(i).UnitID = 2 Then boss.UnitMgr.CreateUnit(cUnits.E_UnitTypes.U_BRAVE, boss.Land.Unit(i).PositionX, boss.Land.Unit(i).PositionY, boss.Land.Unit(i).UnitPlayer, False, -1)
                If boss.Land.Unit(i).UnitID = 3 Then boss.UnitMgr.CreateUnit(cUnits.E_UnitTypes.U_WARRIOR, boss.Land.Unit(i).PositionX, boss.Land.Unit(i).PositionY, boss.Land.Unit(i).UnitPlayer, False, -1)
                If boss.Land.Unit(i).UnitID = 4 Then boss.UnitMgr.CreateUnit(cUnits.E_UnitTypes.U_PRIEST, boss.Land.Unit(i).PositionX, boss.Land.Unit(i).PositionY, boss.Land.Unit(i).UnitPlayer, False, -1)
                If boss.Land.Unit(i).UnitID = 5 Then boss.UnitMgr.CreateUnit(cUnits.E_UnitTypes.U_SPY, boss.Land.Unit(i).PositionX, boss.Land.Unit(i).PositionY, boss.Land.Unit(i).UnitPlayer, False, -1)
                If boss.Land.Unit(i).UnitID = 6 Then boss.UnitMgr.CreateUnit(cUnits.E_UnitTypes.U_FIREWARRIOR, boss.Land.Unit(i).PositionX, boss.Land.Unit(i).PositionY, boss.Land.Unit(i).UnitPlayer, False, -1)
                ' UnitID 1 under this group is a wild man with the fixed owner 8, like UnitID 54
                ' under group 7.
                If boss.Land.Unit(i).UnitID = 1 Then boss.UnitMgr.CreateUnit(cUnits.E_UnitTypes.U_WILDMAN, boss.Land.Unit(i).PositionX, boss.Land.Unit(i).PositionY, 8, False, -1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gets a slot and gives it a blank mesh, then swaps in the template chosen by type and
    ''' subtype, and finally names, positions and rotates the mesh and records the type and grid
    ''' position. A case that no branch handles, such as OT_Building or a Type4 tree, keeps the
    ''' blank mesh and is still placed. Rotation is the record's direction value.
    ''' </summary>
    Public Sub CreateObject(ByVal ObjType As E_ObjectType, ByVal ObjSubType As E_ObjectSubType, ByVal X As Integer, ByVal Z As Integer, ByVal Rotation As Integer, Optional ByVal StoneID As Integer = -1)

        Dim RetID As Integer
        RetID = GetFreeObjectID()
        Obj(RetID).Free = False
        ' The blank mesh makes sure Mesh is set for the calls after the branches, even when none
        ' of them matches.
        Dim Blank As TVMesh = boss.Scene.CreateMeshBuilder()
        Obj(RetID).Mesh = Blank
        If ObjType = E_ObjectType.OT_Tree Then
            If ObjSubType = E_ObjectSubType.OST_Type1 Then
                ' The template is copied through Duplicate, whereas the wood-pile branch below
                ' uses the registered mesh itself.
                Obj(RetID).Mesh = boss.oManager.GetObject("Tree1").Duplicate
                Obj(RetID).MeshSize = 0
                Obj(RetID).Mesh.SetScale(575, 575, 575)
                Obj(RetID).BaseScale = 0.16F
            End If
            If ObjSubType = E_ObjectSubType.OST_Type3 Then
                Obj(RetID).Mesh = boss.oManager.GetObject("Tree10").Duplicate
                Obj(RetID).MeshSize = 0
                Obj(RetID).Mesh.SetScale(575, 575, 575)
                Obj(RetID).BaseScale = 0.16F
            End If
            If ObjSubType = E_ObjectSubType.OST_Type2 Then
                Obj(RetID).Mesh = boss.oManager.GetObject("Tree6").Duplicate
                Obj(RetID).MeshSize = 0
                Obj(RetID).Mesh.SetScale(576, 576, 576)
                Obj(RetID).BaseScale = 0.16F
            End If
        End If
        If ObjType = E_ObjectType.OT_StoneHead Then
            If ObjSubType = E_ObjectSubType.OST_Type1 Then
                Obj(RetID).Mesh = boss.oManager.GetObject("sHead2").Duplicate
                ' The scale is 332.3 on each axis. The rotation set here is replaced by the
                ' general SetRotation below, and the type and position fields are set again after
                ' the branches; only StoneID comes from this branch alone.
                Obj(RetID).Mesh.SetScale(3.323 * 100, 3.323 * 100, 3.323 * 100)
                Obj(RetID).Mesh.SetRotation(0, Rotation, 0)
                Obj(RetID).ObjectType = ObjType
                Obj(RetID).ObjectSubType = ObjSubType
                Obj(RetID).X = X
                Obj(RetID).Z = Z
                Obj(RetID).StoneID = StoneID
            End If
        End If
        If ObjType = E_ObjectType.OT_WoodPile Then
            Obj(RetID).Mesh = boss.oManager.GetObject("UWood1")
            Obj(RetID).MeshSize = 0
            Obj(RetID).Mesh.SetScale(5, 5, 5)
            Obj(RetID).BaseScale = 5.0!
        End If
        ' A branch above that took a template leaves the blank mesh unused.
        If Obj(RetID).Mesh IsNot Blank Then Blank.Destroy()
        ' The slot number keeps the name distinct among placed objects: slot 3 is named
        ' EnvObject3.
        Obj(RetID).Mesh.SetMeshName("EnvObject" & RetID)
        Obj(RetID).Mesh.SetCullMode(CONST_TV_CULLING.TV_BACK_CULL)
        Obj(RetID).Mesh.SetLightingMode(CONST_TV_LIGHTINGMODE.TV_LIGHTING_NORMAL)

        ' World X is mirrored against the landscape width: X = 10 with width W gives W + 310, and
        ' Z = 20 gives 320. The height is sampled there and raised by MeshSize.
        Obj(RetID).Mesh.SetPosition(boss.Land.Landscape.GetLandRealWidth + 470 - (X * 16), boss.Land.Landscape.GetHeight(boss.Land.Landscape.GetLandRealWidth + 470 - (X * 16), Z * 16) + Obj(RetID).MeshSize, Z * 16)
        ' Rotation is scaled by 0.6, so a direction of 100 becomes 60 about the Y axis.
        Obj(RetID).Mesh.SetRotation(0, (Rotation * 0.6), 0)
        Obj(RetID).ObjectType = ObjType
        Obj(RetID).ObjectSubType = ObjSubType
        Obj(RetID).X = X
        Obj(RetID).Z = Z
        ' Every object gets the same Size of 10000, whatever its type.
        Obj(RetID).Size = 10000
    End Sub

    ''' <summary>
    ''' Returns the lowest Free slot from 1 to NumObj; if there is none, it grows the table by one
    ''' and returns the new last index. On the first call Obj is Nothing and NumObj is 0, so ReDim
    ''' Preserve creates Obj(0 To 1) and 1 is returned. After FlushAllObjects NumObj is 0 again, so
    ''' the scan finds nothing and ReDim Preserve Obj(1) cuts the array back to two elements,
    ''' dropping the flushed slots.
    ''' </summary>
    Public Function GetFreeObjectID() As Integer
        Dim i As Integer
        For i = 1 To NumObj
            If Obj(i).Free = True Then Return (i)
        Next
        NumObj = NumObj + 1
        ReDim Preserve Obj(NumObj)
        Return (NumObj)
    End Function

    ''' <summary>
    ''' Moves every placed mesh by one 32-unit cell: an OffsetX or OffsetZ of 1 adds a cell, 2
    ''' subtracts one, and any other value leaves that axis unchanged. The cell value is not
    ''' rounded, so x 330 is cell 10.3125 and moves to 362 on +1. Cells wrap within 1 to 127: x 4064
    ''' is cell 127, +1 gives 128, which wraps to cell 1 at x 32.
    ''' </summary>
    Public Sub OffsetObjectPoints(ByVal OffsetX As Integer, ByVal OffsetZ As Integer)
        Dim PPos As TV_3DVECTOR
        Dim i As Integer
        For i = 1 To NumObj
            If Obj(i).Mesh Is Nothing = False Then
                PPos = Obj(i).Mesh.GetPosition
                PPos.x = PPos.x / 32 'X 
                PPos.z = PPos.z / 32 'Z
                'Offset in X
                If OffsetX = 1 Then PPos.x += 1
                If OffsetX = 2 Then PPos.x -= 1
                'Offset in Z
                If OffsetZ = 1 Then PPos.z += 1
                If OffsetZ = 2 Then PPos.z -= 1
                'Keep point in world
                If PPos.x > 127 Then PPos.x = 1
                If PPos.x < 1 Then PPos.x = 127
                If PPos.z > 127 Then PPos.z = 1
                If PPos.z < 1 Then PPos.z = 127
                ' The height is sampled again at the new point so the mesh sits on the terrain
                ' there.
                Obj(i).Mesh.SetPosition(PPos.x * 32, boss.Land.Landscape.GetHeight(PPos.x * 32, PPos.z * 32), PPos.z * 32)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Exits while Obj is Nothing, that is before the first object is made. Walks every slot up to
    ''' the array's upper bound rather than NumObj, skipping slot 0, and draws only the slots not
    ''' marked Free.
    ''' </summary>
    Public Sub render()
        Dim ObjCount As Integer
        If Obj Is Nothing Then Exit Sub
        For ObjCount = 1 To Obj.Length - 1

            If Obj(ObjCount).Free = False Then

                Obj(ObjCount).Mesh.Render()

            End If


        Next ObjCount
    End Sub

End Class
