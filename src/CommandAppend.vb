Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices

Public Class CommandAppend
    Public Shared Sub Run()
        Dim MyDoc As Document = Application.DocumentManager.MdiActiveDocument '     individuo il documento corrente
        Dim MyPRes As PromptEntityResult = EditorAutoRebar.GetRebar()
        If MyPRes.Status <> PromptStatus.OK Then Exit Sub
        Dim PointOfStart As Point3d
        Dim IndexOfStart As Integer
        Dim MyPointResult As PromptPointResult
        Dim MyPolyline As Polyline
        'qui individuo se il punto selezionato è più prossimo all'inizio o alla fine della polyline
        Using MyTrans As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()
            Dim PointPicked_modelSpace As Point3d = MyPRes.PickedPoint
            'estraggo la polyline
            MyPolyline = CType(MyPRes.ObjectId.GetObject(OpenMode.ForRead), Polyline)
            'individuo le coordinate del punto preciso
            Dim PointPrecise_modelSpace As Point3d = MyPolyline.GetClosestPointTo(ToGlobal(PointPicked_modelSpace, MyDoc), False)
            'ricavo la distanza del punto dall'inizio
            Dim DistPointDallInizio As Double = MyPolyline.GetDistAtPoint(PointPrecise_modelSpace)
            'ricavo la lunghezza totale della curva
            Dim DistTotale As Double = MyPolyline.Length
            'se il punto è scelto più vicino all'inizio comincio a ragionare sin dall'inizio
            If DistPointDallInizio <= DistTotale / 2 Then
                PointOfStart = MyPolyline.StartPoint
                IndexOfStart = 0
                'altrimenti comincio a ragionare dalla fine
            Else
                PointOfStart = MyPolyline.EndPoint
                ' An index equal to NumberOfVertices makes AddVertexAt append after the last
                ' vertex; 0 inserts before the first.
                IndexOfStart = MyPolyline.NumberOfVertices
            End If
            MyTrans.Commit()
        End Using
        ' The read transaction is closed before prompting and the polyline is reopened ForWrite
        ' afterwards; cancelling here leaves it unchanged.
        MyPointResult = EditorAutoRebar.GetVerticeAggiunto(ToLocal(PointOfStart, MyDoc))
        If MyPointResult.Status <> PromptStatus.OK Then Return
        Dim NewVertice As Point3d = MyPointResult.Value
        '         appendo il punto alla polyline
        Using MyTrans As Transaction = Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()
            Dim MyPolylineForEditing As Polyline
            MyPolylineForEditing = CType(MyPRes.ObjectId.GetObject(OpenMode.ForWrite), Polyline)
            'attualizzo la polyline
            MyPolylineForEditing.AddVertexAt(IndexOfStart, To2d(ToGlobal(NewVertice, MyDoc)), 0, 0, 0)

            'commit
            MyTrans.Commit()
        End Using
    End Sub
End Class
