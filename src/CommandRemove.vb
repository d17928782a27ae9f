' Shortens a picked rebar centerline polyline by one end vertex: the start vertex if the pick was
' in the first half of its length, otherwise the last vertex. A polyline with only two vertices is
' erased entirely. Either change is committed in a single transaction.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Public Class CommandRemove

    Public Shared Sub Run()

        Dim vertexToRemove_i As Integer

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument

        Dim pPrResEnt As PromptEntityResult = EditorAutoRebar.GetRebar()

        If pPrResEnt.Status <> PromptStatus.OK Then Exit Sub

        Using trans As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction

            Dim rebarCenterline As Polyline = pPrResEnt.ObjectId.GetObject(OpenMode.ForWrite)

            If rebarCenterline.NumberOfVertices = 2 Then

                rebarCenterline.Erase()
                trans.Commit()
                Exit Sub

            End If

            Dim pickedPoint_model As Point3d = pPrResEnt.PickedPoint
            ' The pick is moved onto the polyline, and its distance along the line decides which
            ' end to cut.
            Dim pickedPoint_global As Point3d = rebarCenterline.GetClosestPointTo(Utility.ToGlobal(pickedPoint_model, doc), False)
            Dim DistanceFromTheStart As Double = rebarCenterline.GetDistAtPoint(pickedPoint_global)

            Dim rebarLength As Double = rebarCenterline.Length

            ' For example, on a 1000-long bar a pick at 300 removes vertex 0 and a pick at 700
            ' removes the last vertex. A pick exactly at 500 removes vertex 0.
            If DistanceFromTheStart <= rebarLength / 2.0# Then
                vertexToRemove_i = 0
            Else
                vertexToRemove_i = rebarCenterline.NumberOfVertices - 1
            End If

            rebarCenterline.RemoveVertexAt(vertexToRemove_i)

            trans.Commit()

        End Using


    End Sub

End Class
