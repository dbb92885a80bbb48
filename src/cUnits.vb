''' <summary>
''' Holds the unit table as an array indexed from 1 to NumberOfUnits, whose slots can be reused.
''' GetFreeUnitID hands out a slot. CreateUnit fills that slot with a billboard textured by unit
''' type and owner. Render draws every slot that is not free. The constructor reads boss.Objs.Owner
''' and boss.TextureFactory, so both must exist before a cUnits is created. It also loads the
''' portrait textures, under the same names that CreateUnit later looks up.
''' </summary>
Public Class cUnits

    Private boss As cRenderer
    Public NumberOfUnits As Integer
    Public Unit() As Unit_S
    Private Screen2D As MTV3D65.TVScreen2DImmediate = New MTV3D65.TVScreen2DImmediate

    Public Enum E_UnitTypes As Integer
        U_BRAVE = 1
        U_SHAMAN = 2
        U_WARRIOR = 3
        U_FIREWARRIOR = 4
        U_ICEWARRIOR = 5
        U_SPY = 6
        U_PRIEST = 7
        U_MAGE = 8
        S_AOD = 9

        'tribe neutral
        U_WILDMAN = 10
    End Enum

    ''' <summary>
    ''' Free marks a slot that GetFreeUnitID may hand out again, and Render skips slots marked this
    ''' way.
    ''' </summary>
    Structure Unit_S
        Dim Free As Boolean
        Dim Mesh As MTV3D65.TVMesh
        Dim UnitType As E_UnitTypes
        Dim PlayerID As Integer
    End Structure

    Public Sub New(ByVal myboss As cRenderer)
        boss = myboss

        'UNIT IMAGES
        boss.TextureFactory.LoadTexture(boss.BasePath & "images\objects\mform.tga", "m_wildman", 64, 64, MTV3D65.CONST_TV_COLORKEY.TV_COLORKEY_BLACK)
        ' For each of the four owner entries, every texture is stored as a type prefix plus that
        ' owner's value, for example "p_brave" & Owner(2). The wildman texture is loaded only once
        ' because it belongs to no tribe.
        For lp As Integer = 0 To 3
            boss.TextureFactory.LoadTexture(boss.BasePath & "images\objects\pors\porfire" & boss.Objs.Owner(lp) & ".tga", "p_firewarrior" & boss.Objs.Owner(lp), 64, 64, MTV3D65.CONST_TV_COLORKEY.TV_COLORKEY_BLACK)
            boss.TextureFactory.LoadTexture(boss.BasePath & "images\objects\pors\porbraves" & boss.Objs.Owner(lp) & ".tga", "p_brave" & boss.Objs.Owner(lp), 64, 64, MTV3D65.CONST_TV_COLORKEY.TV_COLORKEY_BLACK)
            boss.TextureFactory.LoadTexture(boss.BasePath & "images\objects\pors\porwarriors" & boss.Objs.Owner(lp) & ".tga", "p_warrior" & boss.Objs.Owner(lp), 64, 64, MTV3D65.CONST_TV_COLORKEY.TV_COLORKEY_BLACK)
            boss.TextureFactory.LoadTexture(boss.BasePath & "images\objects\pors\porpriest" & boss.Objs.Owner(lp) & ".tga", "p_priest" & boss.Objs.Owner(lp), 64, 64, MTV3D65.CONST_TV_COLORKEY.TV_COLORKEY_BLACK)
            boss.TextureFactory.LoadTexture(boss.BasePath & "images\objects\pors\porspy" & boss.Objs.Owner(lp) & ".tga", "p_spy" & boss.Objs.Owner(lp), 64, 64, MTV3D65.CONST_TV_COLORKEY.TV_COLORKEY_BLACK)
            boss.TextureFactory.LoadTexture(boss.BasePath & "images\objects\pors\porshaman" & boss.Objs.Owner(lp) & ".tga", "p_shaman" & boss.Objs.Owner(lp), 64, 64, MTV3D65.CONST_TV_COLORKEY.TV_COLORKEY_BLACK)
        Next

    End Sub

    ''' <summary>
    ''' For each axis, 1 moves every unit one cell in the plus direction and 2 moves it one cell in
    ''' the minus direction. Any other value leaves that axis unchanged. Cells are 32 world units
    ''' wide.
    ''' </summary>
    Public Sub OffsetUnitPoints(ByVal OffsetX As Integer, ByVal OffsetZ As Integer)
        Dim tmpPos As MTV3D65.TV_3DVECTOR
        For lp As Integer = 1 To NumberOfUnits
            If Unit(lp).Mesh IsNot Nothing Then
                tmpPos = Unit(lp).Mesh.GetPosition  'unit pos
                tmpPos.x = tmpPos.x / 32
                tmpPos.z = tmpPos.z / 32
                If OffsetX = 1 Then tmpPos.x = tmpPos.x + 1
                If OffsetX = 2 Then tmpPos.x = tmpPos.x - 1
                If OffsetZ = 1 Then tmpPos.z = tmpPos.z + 1
                If OffsetZ = 2 Then tmpPos.z = tmpPos.z - 1
                'validate
                If tmpPos.x > 127 Then tmpPos.x = 1
                If tmpPos.x < 1 Then tmpPos.x = 127
                If tmpPos.z > 127 Then tmpPos.z = 1
                If tmpPos.z < 1 Then tmpPos.z = 127
                'scale positions
                Unit(lp).Mesh.SetPosition(tmpPos.x * 32, boss.Land.Landscape.GetHeight(tmpPos.x * 32, tmpPos.z * 32), tmpPos.z * 32)
            End If
        Next
    End Sub

    Public Sub FlushAllUnits()
        For lp As Integer = 1 To NumberOfUnits
            If Unit(lp).Mesh IsNot Nothing Then
                Unit(lp).Mesh.Destroy()
                Unit(lp).Mesh = Nothing
                Unit(lp).Free = True
            End If
        Next
        ' Once the count is reset, GetFreeUnitID starts handing out slots from 1 again.
        NumberOfUnits = 0
    End Sub


    Public Function CreateUnit(ByVal UType As E_UnitTypes, ByVal X As Integer, ByVal Z As Integer, ByVal PlayerID As Integer, Optional ByVal FromHut As Boolean = False, Optional ByVal HutID As Integer = -1) As Integer
        Dim TexID As Integer
        ' Players above 3 get no unit, except wildmen, which are created whatever the player ID.
        ' For types with no texture line below, TexID keeps its default of 0.
        If PlayerID <= 3 Or UType = E_UnitTypes.U_WILDMAN Then
            Dim localid As Integer = GetFreeUnitID()
            Unit(localid).Free = False

            If UType = E_UnitTypes.U_WILDMAN Then TexID = boss.Globals.GetTex("m_wildman")
            If UType = E_UnitTypes.U_FIREWARRIOR Then TexID = boss.Globals.GetTex("p_firewarrior" & boss.Objs.Owner(PlayerID))
            If UType = E_UnitTypes.U_BRAVE Then TexID = boss.Globals.GetTex("p_brave" & boss.Objs.Owner(PlayerID))
            If UType = E_UnitTypes.U_WARRIOR Then TexID = boss.Globals.GetTex("p_warrior" & boss.Objs.Owner(PlayerID))
            If UType = E_UnitTypes.U_PRIEST Then TexID = boss.Globals.GetTex("p_priest" & boss.Objs.Owner(PlayerID))
            If UType = E_UnitTypes.U_SPY Then TexID = boss.Globals.GetTex("p_spy" & boss.Objs.Owner(PlayerID))
            If UType = E_UnitTypes.U_SHAMAN Then TexID = boss.Globals.GetTex("p_shaman" & boss.Objs.Owner(PlayerID))

            ' X is mirrored from the land's right edge and Z is shifted by 64. For example, X = 10
            ' and Z = 5 give world x = width + 380 and z = 144. The height is sampled at the same
            ' point.
            Unit(localid).Mesh = boss.Scene.CreateBillboard(TexID, boss.Land.Landscape.GetLandRealWidth + 540 - (X * 16), boss.Land.Landscape.GetHeight(boss.Land.Landscape.GetLandRealWidth + 540 - (X * 16), Z * 16 + 64), Z * 16 + 64, 64, 64, "unit" & localid)
            Unit(localid).Mesh.SetLightingMode(1) : Unit(localid).Mesh.SetCullMode(1)
            Unit(localid).PlayerID = PlayerID
        End If
    End Function

    Public Sub Render()
        For lp As Integer = 1 To NumberOfUnits
            ' Only slots that are not free are drawn, so a slot reset by FlushAllUnits never
            ' reaches Mesh.Render.
            If Unit(lp).Free = False Then Unit(lp).Mesh.Render()
        Next
    End Sub


    ''' <summary>
    ''' Returns the lowest free slot. If there is none, it adds a new slot at the end, and the
    ''' caller then marks that slot as taken.
    ''' </summary>
    Public Function GetFreeUnitID() As Integer
        For lp As Integer = 1 To NumberOfUnits
            If Unit(lp).Free = True Then Return lp
        Next
        'no free slots so make another
        NumberOfUnits += 1
        ReDim Preserve Unit(NumberOfUnits)
        Return NumberOfUnits
    End Function

End Class
