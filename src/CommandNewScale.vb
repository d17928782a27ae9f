' Changes the stored scale of AutoRebar entities. The implied selection is kept when it contains
' AutoRebar entities; otherwise a new selection is asked for. After a scale is entered, that value
' is written into the xdata of each rebar polyline, mark line and call line in the set.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Command for changing the scale.
''' </summary>
Public Class CommandNewScale

    Public Shared Sub Run()
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument

        ' if one or more autorebar entites are selected leave them selected otherwise - select to change
        Dim selectionResult As PromptSelectionResult = doc.Editor.SelectImplied
        Dim elementsToScale As SelectionSet
        Dim autoRebarObjects As Boolean

        Dim newScale As Double

        'Is there an implied selection?
        If selectionResult.Status <> PromptStatus.OK Then
            autoRebarObjects = False
        Else
            ' The implied selection is kept whole; objects in it without rebar, mark or call xdata
            ' are simply left unchanged by ChangeScale.
            autoRebarObjects = Utility.ContainsAutoRebarEntities(doc.Database, selectionResult.Value.GetObjectIds)
        End If

        If Not autoRebarObjects Then
            selectionResult = EditorAutoRebar.SelectAutoRebarEntities(doc)

        End If

        ' This checks whichever selection now sits in selectionResult, implied or newly prompted;
        ' without a selection the command ends before asking for the scale.
        If Not selectionResult.Status = PromptStatus.OK Then
            Exit Sub
        End If

        ' ask user for new scale
        Dim newScaleResult As PromptDoubleResult
        newScaleResult = EditorAutoRebar.GetScale(doc)
        If newScaleResult.Status <> PromptStatus.OK Then
            Exit Sub
        End If

        elementsToScale = selectionResult.Value
        newScale = newScaleResult.Value

        Call ChangeScale(doc.Database, elementsToScale.GetObjectIds, newScale)

    End Sub

    ''' <summary>
    ''' Each object's xdata is read, only its Scale is replaced, and the whole record is written
    ''' back by id, so the other values read from the entity are written back as they were.
    ''' </summary>
    Private Shared Sub ChangeScale(ByVal db As Database, _
                                   ByRef objIds As ObjectId(), _
                                   ByVal scale As Double)

        Using trx As Transaction = db.TransactionManager.StartTransaction

            Dim ent As Entity
            For Each objId As ObjectId In objIds
                ent = objId.GetObject(OpenMode.ForRead)
                ' Polylines count only with rebar xdata and lines only with mark or call xdata;
                ' because of the ElseIf, a line with mark xdata is handled as a mark even if it
                ' also has call xdata.
                If TypeOf ent Is Polyline Then

                    Dim pline As Polyline = ent
                    If XdataRebar.ContainsRebarXData(pline) Then
                        Dim rebarData As New XdataRebar
                        rebarData.Read(pline)
                        rebarData.Scale = scale
                        rebarData.Write(db, pline.Id)
                    End If

                ElseIf TypeOf ent Is Line Then

                    Dim ln As Line = ent
                    If XdataMark.ContainsMarkXData(ln) Then
                        Dim mk As New XdataMark
                        mk.Read(ln)
                        mk.Scale = scale
                        mk.Write(db, ln.Id)
                    ElseIf XdataCall.ContainsCallXData(ln) Then
                        Dim call_ As New XdataCall
                        call_.Read(ln)
                        call_.Scale = scale
                        call_.Write(db, ln.Id)
                    End If

                End If
            Next

            ' Save changes
            trx.Commit()
        End Using

    End Sub

End Class
