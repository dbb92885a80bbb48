' Keeps the list of placed buildings and turns a type, tile position, owner and rotation into a
' textured mesh standing on levelled ground. The constructor registers per-owner templates with
' the object manager. CreateBuilding takes a slot from GetFreeBuildingID, copies a template,
' centres it on its footprint, and then calls FlattenForBuilding to level the terrain under it.
' Render draws the occupied slots, OffsetBuildingPoints shifts every mesh by one tile with
' wrap-around, and FlushAllBuildings destroys them all. The Building array is used from index 1 up
' to NumberOfBuildings, and slots are reused through their Free flag.
Imports MTV3D65

Public Class cBuildings

    Dim Renderer As cRenderer

    ''' <summary>
    ''' Only some members get a template and footprint in CreateBuilding; BT_None, BT_Destroyed,
    ''' BT_Valut and BT_Prison match none of its branches.
    ''' </summary>
    Public Enum E_BuildingType

        BT_None
        BT_SmallHut
        BT_MediumHut
        BT_LargeHut
        BT_FWTrain
        BT_RS_Pillars

        BT_WTrain
        BT_Tower
        BT_Destroyed
        BT_Campfire
        BT_Temple
        BT_SpyTrain
        BT_BoatHut
        BT_BalloonHut
        BT_Valut
        BT_Prison

    End Enum

    ''' <summary>
    ''' X and Z hold the tile corner after the mirroring in CreateBuilding, Xsize and Zsize the
    ''' footprint in tiles, and Rotation a count of 90-step turns. Free marks a slot that
    ''' GetFreeBuildingID may hand out again.
    ''' </summary>
    Structure Buildings_S

        Dim Mesh As TVMesh
        Dim X As Integer
        Dim Z As Integer
        Dim Xsize As Integer
        Dim Zsize As Integer
        Dim Free As Boolean
        Dim PlayerID As Integer
        Dim Rotation As Integer
        Dim BuildingType As E_BuildingType

    End Structure

    ''' <summary>
    ''' Index 0 is never used; slots run from 1 to NumberOfBuildings.
    ''' </summary>
    Public Building() As Buildings_S
    Public NumberOfBuildings As Integer
    Public SX, SZ As Integer


    ''' <summary>
    ''' Registers every template that CreateBuilding looks up: one set per owner 0 to 3, keyed and
    ''' loaded as the type name plus Objs.Owner(n), and the pillar that all owners share.
    ''' </summary>
    Public Sub New(ByVal myboss As cRenderer)
        Renderer = myboss
        Dim Template As TVMesh
        For lp As Integer = 0 To 3
            For Each Key As String In New String() {"BuildingCol_Small", "BuildingCol_Big", "BuildingCol_SpyTrain", "BuildingCol_FWTrain", "BuildingCol_WTrain", "BuildingCol_BoatHut", "BuildingCol_WarTower", "BuildingCol_BalloonHut"}
                Template = Renderer.Scene.CreateMeshBuilder
                Template.LoadXFile(Renderer.BasePath & Key & Renderer.Objs.Owner(lp))
                Renderer.oManager.AddObject(Key & Renderer.Objs.Owner(lp), Template)
            Next
        Next
        ' The pillar is the model that LoadGameObjects already loaded as pillar1.
        Renderer.oManager.AddObject("BuildingCol_RS_Pillar", Renderer.oManager.GetObject("pillar1"))
    End Sub

    ''' <summary>
    ''' Moves each building one tile along X and/or Z, where 1 means +1, 2 means -1 and any other
    ''' value leaves that axis alone. Positions are converted to tile units by dividing by 32 and
    ''' wrap within 1 to 127, so tile 127 moved +1 becomes 1 and tile 1 moved -1 becomes 127. Only
    ''' the mesh moves, not the stored X and Z fields, and its height is re-read from the landscape
    ''' at the new spot.
    ''' </summary>
    Public Sub OffsetBuildingPoints(ByVal OffsetX As Integer, ByVal OffsetZ As Integer)

        Dim Pos As TV_3DVECTOR

        For BuildingCTR = 1 To NumberOfBuildings

            If Not Building(BuildingCTR).Mesh Is Nothing Then

                Pos = Building(BuildingCTR).Mesh.GetPosition

                Pos.x = Pos.x / 32
                Pos.z = Pos.z / 32

                If OffsetX = 1 Then Pos.x = Pos.x + 1
                If OffsetX = 2 Then Pos.x = Pos.x - 1
                If OffsetZ = 1 Then Pos.z = Pos.z + 1
                If OffsetZ = 2 Then Pos.z = Pos.z - 1

                If Pos.x > 127 Then Pos.x = 1
                If Pos.x < 1 Then Pos.x = 127

                If Pos.z > 127 Then Pos.z = 1
                If Pos.z < 1 Then Pos.z = 127

                Building(BuildingCTR).Mesh.SetPosition(Pos.x * 32, Renderer.Land.Landscape.GetHeight(Pos.x * 32, Pos.z * 32), Pos.z * 32)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Only slots with Free set to False are drawn; CreateBuilding always gives such a slot a mesh,
    ''' at least its placeholder.
    ''' </summary>
    Public Sub Render()

        For BuildingCTR = 1 To NumberOfBuildings
            If Building(BuildingCTR).Free = False Then
                Building(BuildingCTR).Mesh.Render()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Destroys every mesh, marks its slot free and resets the count to 0. GetFreeBuildingID
    ''' searches only up to the count, so the next creation starts again at slot 1, and ReDim
    ''' Preserve resizes the array to that count.
    ''' </summary>
    Public Sub FlushAllBuildings()

        For BuildingCTR = 1 To NumberOfBuildings
            If Not Building(BuildingCTR).Mesh Is Nothing Then
                Building(BuildingCTR).Mesh.Destroy()
                Building(BuildingCTR).Mesh = Nothing
                Building(BuildingCTR).Free = True
            End If
        Next
        NumberOfBuildings = 0

    End Sub

    ''' <summary>
    ''' X is mirrored and both coordinates are shifted before use, so X 10 and Z 5 become (127 - 10)
    ''' - 3 = 114 and 7. The slot first gets an empty mesh, so types with no template branch, such
    ''' as BT_Campfire, still have a mesh for Render and the later setters.
    ''' </summary>
    Public Sub CreateBuilding(ByVal BType As E_BuildingType, ByVal X As Integer, ByVal Z As Integer, ByVal PlayerID As Integer, ByVal Rotation As Integer)

        X = (127 - X) - 3
        Z = Z + 2

        Dim tID As Integer
        tID = GetFreeBuildingID()
        Dim Blank As TVMesh = Renderer.Scene.CreateMeshBuilder()
        Building(tID).Mesh = Blank
        Building(tID).Free = False
        Building(tID).PlayerID = PlayerID

        ' The three hut sizes copy the same small template and get the same 3 by 3 footprint
        ' below; they differ only in the BuildingType that is stored.
        If BType = E_BuildingType.BT_SmallHut Then
            Building(tID).Mesh = Renderer.oManager.GetObject("BuildingCol_Small" & Renderer.Objs.Owner(PlayerID)).Duplicate
            Building(tID).Mesh.SetScale(422.5, 422.5, 422.5)
        End If

        If BType = E_BuildingType.BT_MediumHut Then
            Building(tID).Mesh = Renderer.oManager.GetObject("BuildingCol_Small" & Renderer.Objs.Owner(PlayerID)).Duplicate
            Building(tID).Mesh.SetScale(422.5, 422.5, 422.5)
        End If

        If BType = E_BuildingType.BT_LargeHut Then
            Building(tID).Mesh = Renderer.oManager.GetObject("BuildingCol_Small" & Renderer.Objs.Owner(PlayerID)).Duplicate
            Building(tID).Mesh.SetScale(422.5, 422.5, 422.5)
        End If

        If BType = E_BuildingType.BT_Temple Then
            Building(tID).Mesh = Renderer.oManager.GetObject("BuildingCol_Big" & Renderer.Objs.Owner(PlayerID)).Duplicate
            Building(tID).Mesh.SetScale(422.5, 422.5, 422.5)
        End If

        ' SpyTrain keeps its template's own scale, unlike the other per-owner types.
        If BType = E_BuildingType.BT_SpyTrain Then
            Building(tID).Mesh = Renderer.oManager.GetObject("BuildingCol_SpyTrain" & Renderer.Objs.Owner(PlayerID)).Duplicate
        End If

        If BType = E_BuildingType.BT_FWTrain Then
            Building(tID).Mesh = Renderer.oManager.GetObject("BuildingCol_FWTrain" & Renderer.Objs.Owner(PlayerID)).Duplicate
            Building(tID).Mesh.SetScale(422.5, 422.5, 422.5)
        End If

        If BType = E_BuildingType.BT_WTrain Then
            Building(tID).Mesh = Renderer.oManager.GetObject("BuildingCol_WTrain" & Renderer.Objs.Owner(PlayerID)).Duplicate
            Building(tID).Mesh.SetScale(422.5, 422.5, 422.5)
        End If

        If BType = E_BuildingType.BT_Tower Then
            Building(tID).Mesh = Renderer.oManager.GetObject("BuildingCol_WarTower" & Renderer.Objs.Owner(PlayerID)).Duplicate
            Building(tID).Mesh.SetScale(422.5, 422.5, 422.5)
        End If

        If BType = E_BuildingType.BT_BoatHut Then
            Building(tID).Mesh = Renderer.oManager.GetObject("BuildingCol_BoatHut" & Renderer.Objs.Owner(PlayerID)).Duplicate
            Building(tID).Mesh.SetScale(422.5, 422.5, 422.5)
        End If

        If BType = E_BuildingType.BT_BalloonHut Then
            Building(tID).Mesh = Renderer.oManager.GetObject("BuildingCol_BalloonHut" & Renderer.Objs.Owner(PlayerID)).Duplicate
            Building(tID).Mesh.SetScale(422.5, 422.5, 422.5)
        End If

        ' The pillar comes from one template shared by all owners and uses a much smaller scale of
        ' 12.5.
        If BType = E_BuildingType.BT_RS_Pillars Then
            Building(tID).Mesh = Renderer.oManager.GetObject("BuildingCol_RS_Pillar").Duplicate
            Building(tID).Mesh.SetScale(12.5, 12.5, 12.5)
        End If

        ' A branch above that took a template leaves the empty mesh unused.
        If Building(tID).Mesh IsNot Blank Then Blank.Destroy()

        Building(tID).Mesh.SetMeshName("BUILDING" & tID)

        ' Each case stores the footprint size in tiles and centres the mesh on it, at tile * 32
        ' plus size * 16, which is half the footprint width. For BT_FWTrain at X 114 that gives
        ' 114 * 32 + 4 * 16 = 3712, and the height is sampled at that centre. Types with no case
        ' keep the X, Z and size values the slot already held, and their BuildingType is not set.
        Select Case BType

            Case E_BuildingType.BT_FWTrain

                Building(tID).X = X
                Building(tID).Z = Z
                Building(tID).Xsize = 4
                Building(tID).Zsize = 4
                Building(tID).Mesh.SetPosition((X * 32) + (Building(tID).Xsize * 16), Renderer.Land.Landscape.GetHeight((X * 32) + (Building(tID).Xsize * 16), (Z * 32) + (Building(tID).Zsize * 16)), (Z * 32) + (Building(tID).Zsize * 16))
                Building(tID).Rotation = Rotation
                Building(tID).BuildingType = E_BuildingType.BT_FWTrain

            Case E_BuildingType.BT_WTrain

                Building(tID).X = X
                Building(tID).Z = Z
                Building(tID).Xsize = 3
                Building(tID).Zsize = 3
                Building(tID).Mesh.SetPosition((X * 32) + (Building(tID).Xsize * 16), Renderer.Land.Landscape.GetHeight((X * 32) + (Building(tID).Xsize * 16), (Z * 32) + (Building(tID).Zsize * 16)), (Z * 32) + (Building(tID).Zsize * 16))
                Building(tID).Rotation = Rotation
                Building(tID).BuildingType = E_BuildingType.BT_WTrain

            Case E_BuildingType.BT_SmallHut

                Building(tID).X = X
                Building(tID).Z = Z
                Building(tID).Xsize = 3
                Building(tID).Zsize = 3
                Building(tID).Mesh.SetPosition((X * 32) + (Building(tID).Xsize * 16), Renderer.Land.Landscape.GetHeight((X * 32) + (Building(tID).Xsize * 16), (Z * 32) + (Building(tID).Zsize * 16)), (Z * 32) + (Building(tID).Zsize * 16))
                Building(tID).Rotation = Rotation
                Building(tID).BuildingType = E_BuildingType.BT_SmallHut

            Case E_BuildingType.BT_MediumHut

                Building(tID).X = X
                Building(tID).Z = Z
                Building(tID).Xsize = 3
                Building(tID).Zsize = 3
                Building(tID).Mesh.SetPosition((X * 32) + (Building(tID).Xsize * 16), Renderer.Land.Landscape.GetHeight((X * 32) + (Building(tID).Xsize * 16), (Z * 32) + (Building(tID).Zsize * 16)), (Z * 32) + (Building(tID).Zsize * 16))
                Building(tID).Rotation = Rotation
                Building(tID).BuildingType = E_BuildingType.BT_MediumHut

            Case E_BuildingType.BT_LargeHut

                Building(tID).X = X
                Building(tID).Z = Z
                Building(tID).Xsize = 3
                Building(tID).Zsize = 3
                Building(tID).Mesh.SetPosition((X * 32) + (Building(tID).Xsize * 16), Renderer.Land.Landscape.GetHeight((X * 32) + (Building(tID).Xsize * 16), (Z * 32) + (Building(tID).Zsize * 16)), (Z * 32) + (Building(tID).Zsize * 16))
                Building(tID).Rotation = Rotation
                Building(tID).BuildingType = E_BuildingType.BT_LargeHut

            Case E_BuildingType.BT_Campfire

                Building(tID).X = X
                Building(tID).Z = Z
                Building(tID).Xsize = 1
                Building(tID).Zsize = 1
                Building(tID).Mesh.SetPosition((X * 32) + (Building(tID).Xsize * 16), Renderer.Land.Landscape.GetHeight((X * 32) + (Building(tID).Xsize * 16), (Z * 32) + (Building(tID).Zsize * 16)), (Z * 32) + (Building(tID).Zsize * 16))
                Building(tID).Rotation = Rotation
                Building(tID).BuildingType = E_BuildingType.BT_Campfire

            Case E_BuildingType.BT_Temple

                Building(tID).X = X
                Building(tID).Z = Z
                Building(tID).Xsize = 5
                Building(tID).Zsize = 5
                Building(tID).Mesh.SetPosition((X * 32) + (Building(tID).Xsize * 16), Renderer.Land.Landscape.GetHeight((X * 32) + (Building(tID).Xsize * 16), (Z * 32) + (Building(tID).Zsize * 16)), (Z * 32) + (Building(tID).Zsize * 16))
                Building(tID).Rotation = Rotation
                Building(tID).BuildingType = E_BuildingType.BT_Temple

            Case E_BuildingType.BT_SpyTrain

                Building(tID).X = X
                Building(tID).Z = Z
                Building(tID).Xsize = 2
                Building(tID).Zsize = 2
                Building(tID).Mesh.SetPosition((X * 32) + (Building(tID).Xsize * 16), Renderer.Land.Landscape.GetHeight((X * 32) + (Building(tID).Xsize * 16), (Z * 32) + (Building(tID).Zsize * 16)), (Z * 32) + (Building(tID).Zsize * 16))
                Building(tID).Rotation = Rotation
                Building(tID).BuildingType = E_BuildingType.BT_SpyTrain

            Case E_BuildingType.BT_Tower

                Building(tID).X = X
                Building(tID).Z = Z
                Building(tID).Xsize = 1
                Building(tID).Zsize = 1
                Building(tID).Mesh.SetPosition((X * 32) + (Building(tID).Xsize * 16), Renderer.Land.Landscape.GetHeight((X * 32) + (Building(tID).Xsize * 16), (Z * 32) + (Building(tID).Zsize * 16)), (Z * 32) + (Building(tID).Zsize * 16))
                Building(tID).Rotation = Rotation
                Building(tID).BuildingType = E_BuildingType.BT_Tower

            Case E_BuildingType.BT_RS_Pillars

                Building(tID).X = X
                Building(tID).Z = Z
                Building(tID).Xsize = 4
                Building(tID).Zsize = 4
                Building(tID).Mesh.SetPosition((X * 32) + (Building(tID).Xsize * 16), Renderer.Land.Landscape.GetHeight((X * 32) + (Building(tID).Xsize * 16), (Z * 32) + (Building(tID).Zsize * 16)), (Z * 32) + (Building(tID).Zsize * 16))
                Building(tID).Rotation = Rotation
                Building(tID).BuildingType = E_BuildingType.BT_RS_Pillars

            Case E_BuildingType.BT_BoatHut

                Building(tID).X = X
                Building(tID).Z = Z
                Building(tID).Xsize = 3
                Building(tID).Zsize = 3
                Building(tID).Mesh.SetPosition((X * 32) + (Building(tID).Xsize * 16), Renderer.Land.Landscape.GetHeight((X * 32) + (Building(tID).Xsize * 16), (Z * 32) + (Building(tID).Zsize * 16)), (Z * 32) + (Building(tID).Zsize * 16))
                Building(tID).Rotation = Rotation
                Building(tID).BuildingType = E_BuildingType.BT_BoatHut

            Case E_BuildingType.BT_BalloonHut

                Building(tID).X = X
                Building(tID).Z = Z
                Building(tID).Xsize = 3
                Building(tID).Zsize = 3
                Building(tID).Mesh.SetPosition((X * 32) + (Building(tID).Xsize * 16), Renderer.Land.Landscape.GetHeight((X * 32) + (Building(tID).Xsize * 16), (Z * 32) + (Building(tID).Zsize * 16)), (Z * 32) + (Building(tID).Zsize * 16))
                Building(tID).Rotation = Rotation
                Building(tID).BuildingType = E_BuildingType.BT_BalloonHut

        End Select

        ' Flattening runs after positioning and overwrites the mesh height with the levelled
        ' terrain height.
        FlattenForBuilding(tID, X, Z, Building(tID).Xsize, Building(tID).Zsize)

        ' Rotation counts steps of 90 about the vertical axis.
        Building(tID).Mesh.SetRotation(0, Rotation * 90, 0)
        Building(tID).Mesh.SetBlendingMode(CONST_TV_BLENDINGMODE.TV_BLEND_ALPHA)
        Building(tID).Mesh.SetLightingMode(CONST_TV_LIGHTINGMODE.TV_LIGHTING_NORMAL)
        Building(tID).Mesh.SetCullMode(CONST_TV_CULLING.TV_BACK_CULL)
        ' Uses the material built in cAtmosphere.InitLight, so the atmosphere must exist before
        ' any building is created.
        Building(tID).Mesh.SetMaterial(Renderer.Atmosphere.Material)

    End Sub

    ''' <summary>
    ''' Levels the terrain under a footprint to the height found at its far corner (SX + SW, SZ +
    ''' SH), and a negative height becomes 2. Both loops include their end, so a 3 by 3 building
    ''' sets a 4 by 4 block of 16 height points. The mesh is given that same height on each pass, so
    ''' it ends up resting on the flattened ground.
    ''' </summary>
    Public Sub FlattenForBuilding(ByVal BuID As Integer, ByVal SX As Integer, ByVal SZ As Integer, ByVal SW As Integer, ByVal SH As Integer)

        Dim FlattenHeight As Integer = Renderer.Land.GetLandHeight(SX + SW, SZ + SH)
        If FlattenHeight < 0 Then FlattenHeight = 2

        For TX = SX To SX + SW
            For TZ = SZ To SZ + SH
                Renderer.Land.SetLandHeight(TX, TZ, FlattenHeight)
                Building(BuID).Mesh.SetPosition(Building(BuID).Mesh.GetPosition.x, FlattenHeight, Building(BuID).Mesh.GetPosition.z)
            Next
        Next

        ' Height changes are pushed to the landscape once, after the whole block has been written.
        Renderer.Land.Landscape.FlushHeightChanges()

    End Sub

    ''' <summary>
    ''' Returns the first slot marked Free, searching from 1. If none is free, it grows the array by
    ''' one with ReDim Preserve, keeping existing buildings, and returns the new last index; with
    ''' three used slots and none free, it returns 4.
    ''' </summary>
    Public Function GetFreeBuildingID() As Integer

        For BuildingCTR = 1 To NumberOfBuildings
            If Building(BuildingCTR).Free Then
                Return BuildingCTR
            End If
        Next

        NumberOfBuildings = NumberOfBuildings + 1
        ReDim Preserve Building(NumberOfBuildings)
        Return NumberOfBuildings

    End Function


End Class
