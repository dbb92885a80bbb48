''' <summary>
''' Keeps two lookup tables, one of meshes and one of actors, each stored under a name. Each table
''' lives in an array that starts at index 1. Add appends an entry and grows the array by one. Get
''' searches the table in order and returns a duplicate of the first entry whose name matches, or
''' Nothing if none does.
''' </summary>
Public Class ObjectManager

    Private Structure ObjectEntry
        Dim Name As String
        Dim Mesh As MTV3D65.TVMesh
    End Structure
    Private Obj() As ObjectEntry
    Public NumObjects As Integer

    Sub AddObject(ByVal Obj_Name As String, ByRef Obj_Mesh As MTV3D65.TVMesh)
        NumObjects += 1
        ' The upper bound always equals the count, so entries fill 1..NumObjects and slot 0 stays
        ' empty.
        ReDim Preserve Obj(NumObjects)
        Obj(NumObjects).Mesh = Obj_Mesh
        Obj(NumObjects).Name = Obj_Name
    End Sub

    Public Function GetObject(ByVal Obj_Name As String) As MTV3D65.TVMesh
        For lp As Integer = 1 To NumObjects
            ' Only the first entry with a given name can be returned, so a later entry with the
            ' same name is never reached. The caller gets the result of Duplicate, not the stored
            ' mesh.
            If Obj(lp).Name = Obj_Name Then Return Obj(lp).Mesh.Duplicate()
        Next
        Return Nothing
    End Function

    Private Structure ActorEntry
        Dim Name As String
        Dim Actor As MTV3D65.TVActor
    End Structure
    Private Act() As ActorEntry
    Public NumActors As Integer

    Sub AddActor(ByVal Act_Name As String, ByRef Act_Actor As MTV3D65.TVActor)
        NumActors += 1
        ReDim Preserve Act(NumActors)
        Act(NumActors).Actor = Act_Actor
        Act(NumActors).Name = Act_Name
    End Sub

    Public Function GetActor(ByVal Act_Name As String) As MTV3D65.TVActor
        For lp As Integer = 1 To NumActors
            ' Actors follow the same rules as meshes: the first name match wins, and the result
            ' comes from Duplicate with the "clone_" argument.
            If Act(lp).Name = Act_Name Then Return Act(lp).Actor.Duplicate("clone_")
        Next
        Return Nothing
    End Function

End Class
