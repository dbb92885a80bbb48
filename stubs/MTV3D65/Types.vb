' Stand-in for the MTV3D65 3D engine library: its structures and constants. It draws nothing.

Public Structure TV_3DVECTOR
    Public x As Single
    Public y As Single
    Public z As Single
End Structure

Public Structure TV_COLOR
    Public r As Single
    Public g As Single
    Public b As Single
    Public a As Single
End Structure

''' <summary>
''' Has only these five fields, fewer than the library's TV_LIGHT, which also carries position,
''' range and specular colour.
''' </summary>
Public Structure TV_LIGHT
    Public ambient As TV_COLOR
    Public diffuse As TV_COLOR
    Public direction As TV_3DVECTOR
    Public attenuation As TV_3DVECTOR
    Public [type] As CONST_TV_LIGHTTYPE
End Structure

''' <summary>Values are the Windows virtual-key codes of the keys.</summary>
Public Enum CONST_TV_KEY
    TV_KEY_A = Keys.A
    TV_KEY_D = Keys.D
    TV_KEY_S = Keys.S
    TV_KEY_W = Keys.W
End Enum

Public Enum CONST_TV_WATERMARKPLACE
    TV_WATERMARK_BOTTOMRIGHT
End Enum

Public Enum CONST_TV_LIGHTINGMODE
    TV_LIGHTING_NORMAL
End Enum

Public Enum CONST_TV_LANDSCAPE_PRECISION
    TV_PRECISION_LOW = 32
End Enum

Public Enum CONST_TV_LANDSCAPE_AFFINE
    TV_AFFINE_LOW = 2
End Enum

Public Enum CONST_TV_COLORKEY
    TV_COLORKEY_BLACK
End Enum

Public Enum CONST_TV_BLENDINGMODE
    TV_BLEND_ALPHA
End Enum

Public Enum CONST_TV_CULLING
    TV_BACK_CULL = 1
End Enum

Public Enum CONST_TV_FOG
    TV_FOG_EXP
End Enum

Public Enum CONST_TV_FOGTYPE
    TV_FOG_PIXEL
End Enum

Public Enum CONST_TV_LIGHTTYPE
    TV_LIGHT_DIRECTIONAL
End Enum
