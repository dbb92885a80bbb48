' Sets up the scene's sky, fog, lighting and two scrolling cloud layers, and draws the sky each
' frame. The constructor builds the lights and shared material through InitLight, loads the
' textures, and turns on exponential per-pixel fog and the sky sphere. CreateCloud must run before
' SkyRender, because SkyRender indexes the two cloud entries that only CreateCloud allocates.
' cBuildings applies Material to every building mesh.
Imports MTV3D65


Public Class cAtmosphere

    Dim Renderer As cRenderer

    Public SkyAtmosphere As New TVAtmosphere
    Public Material As Integer

    'lightstuff
    Dim DirLight As Integer

    'cloudstuff
    Dim CloudTex(1) As Integer, SkySphereTex As Integer
    Private m_Cloud() As SkyLayer
    Public Structure SkyLayer
        Dim CloudMesh As TVMesh
        Dim ScrollSpeedX As Single
        Dim ScrollSpeedY As Single
    End Structure
  
    ''' <summary>
    ''' Renderer has to be assigned before InitLight runs, because InitLight reaches the globals,
    ''' light engine and material factory through it.
    ''' </summary>
    Public Sub New(ByVal myboss As cRenderer)

        Renderer = myboss

        InitLight()

        ' Both cloud textures use black as the color key, so black texels become transparent and
        ' the alpha test set in CreateCloud drops them.
        CloudTex(0) = Renderer.TextureFactory.LoadTexture(Renderer.BasePath & "e12an3.dds", "Atmo_Cloud1Tex", 600, 600, CONST_TV_COLORKEY.TV_COLORKEY_BLACK)
        CloudTex(1) = Renderer.TextureFactory.LoadTexture(Renderer.BasePath & "tshape.dds", "Atmo_cloud2tex", 600, 600, CONST_TV_COLORKEY.TV_COLORKEY_BLACK)

        SkySphereTex = Renderer.TextureFactory.LoadTexture(Renderer.BasePath & "apc-sky_v2.rar", "Atmo_SkySphereTex")

        With SkyAtmosphere

            .Fog_Enable(True)
            .Fog_SetType(CONST_TV_FOG.TV_FOG_EXP, CONST_TV_FOGTYPE.TV_FOG_PIXEL)
            .Fog_SetParameters(0, 0, 0.00038461538)

        End With

        SkyAtmosphere.SkySphere_Enable(True)
        SkyAtmosphere.SkySphere_SetRadius(1000)
        SkyAtmosphere.SkySphere_SetPolyCount(20)
        SkyAtmosphere.SkySphere_SetTexture(SkySphereTex)

    End Sub

    Public Sub CreateCloud()

        ReDim m_Cloud(1)
        For CTR = 0 To 1

            m_Cloud(CTR).CloudMesh = Renderer.Scene.CreateMeshBuilder()
            m_Cloud(CTR).CloudMesh.CreateSphere(3500, 16, 16)
            m_Cloud(CTR).CloudMesh.SetTexture(CloudTex(CTR))
            m_Cloud(CTR).CloudMesh.SetAlphaTest(True, 2)
            m_Cloud(CTR).CloudMesh.SetBlendingMode(CONST_TV_BLENDINGMODE.TV_BLEND_ALPHA)
            ' Rnd with a positive argument returns the next value in [0, 1), so the X speed falls
            ' in [0, 0.002) and the Y speed in [0, 0.0009).
            m_Cloud(CTR).ScrollSpeedX = 0.002 * Rnd(100)
            m_Cloud(CTR).ScrollSpeedY = 0.0009 * Rnd(100)
            m_Cloud(CTR).CloudMesh.SetTextureModEnable(True)
            m_Cloud(CTR).CloudMesh.SetCullMode(CONST_TV_CULLING.TV_BACK_CULL)
            Dim CamPos As TV_3DVECTOR = Renderer.Camera.GetPosition
            m_Cloud(CTR).CloudMesh.SetPosition(CamPos.x, CamPos.y, CamPos.z)

        Next

    End Sub

    Public Sub InitLight()

        Dim PointLightPos As TV_3DVECTOR

        Dim DirLightT As TV_LIGHT
        With DirLightT
            .ambient = Renderer.Globals.TVColor(1, 1, 1, 0.2)
            .diffuse = Renderer.Globals.TVColor(1, 1, 1, 0.2)
            .direction = Renderer.Globals.Vector(-1, -2, -1)
            .attenuation = Renderer.Globals.Vector(1, 1, 1)
            .type = CONST_TV_LIGHTTYPE.TV_LIGHT_DIRECTIONAL
        End With
        DirLight = Renderer.LightEngine.CreateLight(DirLightT, "LoadLevel->Dirlight")

        PointLightPos.x = 8096
        PointLightPos.y = 6200
        PointLightPos.z = 8096

        ' The point light is created under the name "LightPoint" and then looked up again by that
        ' same string, so the two must match.
        Renderer.LightEngine.CreatePointLight(PointLightPos, 0.2, 0.2, 0.2, 38000, "LightPoint", 0.39)
        Renderer.LightEngine.SetLightProperties(Renderer.Globals.GetLight("LightPoint"), True, True, True)

        With Renderer.MaterialFactory
            Material = .CreateMaterial("LevelLoadMat")
            .SetAmbient(Material, 0.19, 0.19, 0.19, 1)
            .SetDiffuse(Material, 0.14, 0.14, 0.14, 1)
            .SetEmissive(Material, 0, 0, 0, 1)
            .SetSpecular(Material, 0, 0, 0, 1)
        End With

    End Sub

    Public Sub SkyRender()

        SkyAtmosphere.SkySphere_Render()

        For CTR = 0 To 1
            ' The offset grows linearly with the engine tick count. With ScrollSpeedX 0.001 and
            ' TickCount 10000, the U offset is 0.001 * 20 = 0.02, so the texture drifts steadily
            ' over time.
            m_Cloud(CTR).CloudMesh.SetTextureModTranslationScale(m_Cloud(CTR).ScrollSpeedX * (Renderer.Engine.TickCount * 0.002), m_Cloud(CTR).ScrollSpeedY * (Renderer.Engine.TickCount * 0.002))
            m_Cloud(CTR).CloudMesh.Render()

        Next

    End Sub

End Class
