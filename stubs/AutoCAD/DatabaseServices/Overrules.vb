' Stand-in for AutoCAD: the overrule kinds that live in DatabaseServices. A MyBase call goes on to the
' next overrule of the same kind that applies to the entity, or to AutoCAD's own behaviour.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Class TransformOverrule
        Inherits Overrule

        Public Overridable Sub Explode(entity As Entity, entitySet As DBObjectCollection)
            Dim nextOne As TransformOverrule = NextInChain(Of TransformOverrule)(entity)
            If nextOne IsNot Nothing Then nextOne.Explode(entity, entitySet) Else entity.SubExplode(entitySet)
        End Sub
    End Class

    Public Class PropertiesOverrule
        Inherits Overrule

        Public Overridable Sub List(entity As Entity)
            Dim nextOne As PropertiesOverrule = NextInChain(Of PropertiesOverrule)(entity)
            If nextOne IsNot Nothing Then nextOne.List(entity) Else DefaultList(entity)
        End Sub

        Public Overridable Function GetClassID(dbObject As DBObject) As Guid
            Return Guid.Empty
        End Function

        ''' <summary>The listing of an entity that no overrule lists: type, handle, layer, geometry and text.</summary>
        Friend Shared Sub DefaultList(entity As Entity)
            Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf & "                  " & entity.DxfName & "   Layer: """ & entity.Layer & """" &
                vbLf & "                            Handle = " & entity.Handle.ToString() & vbLf & "                  " & entity.Describe())
        End Sub

        ''' <summary>LIST: through the properties overrules, else the default listing.</summary>
        Friend Shared Sub ListEntity(entity As Entity)
            Dim overrules As List(Of PropertiesOverrule) = Chain(Of PropertiesOverrule)(entity)
            If overrules.Count > 0 Then overrules(0).List(entity) Else DefaultList(entity)
        End Sub
    End Class

    ''' <summary>Object snaps are not part of this host; no command reaches them.</summary>
    Public Class OsnapOverrule
        Inherits Overrule

        Public Overridable Sub GetObjectSnapPoints(entity As Entity, snapMode As ObjectSnapModes, gsSelectionMark As IntPtr, pickPoint As Point3d, lastPoint As Point3d, viewTransform As Matrix3d, snapPoints As Point3dCollection, geometryIds As IntegerCollection)
            Throw New NotSupportedException("OsnapOverrule.GetObjectSnapPoints")
        End Sub

        Public Overridable Sub GetObjectSnapPoints(entity As Entity, snapMode As ObjectSnapModes, gsSelectionMark As IntPtr, pickPoint As Point3d, lastPoint As Point3d, viewTransform As Matrix3d, snapPoints As Point3dCollection, geometryIds As IntegerCollection, insertionMat As Matrix3d)
            Throw New NotSupportedException("OsnapOverrule.GetObjectSnapPoints")
        End Sub
    End Class

End Namespace
