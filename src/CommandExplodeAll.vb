Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Class for the command ExplodeAll.
''' </summary>
Public Class CommandExplodeAll

    ''' <summary>
    ''' Explodes, without prompts, every AutoRebar entity of the current space through its explode
    ''' overrule, as EXPLODE does, then the bar bending schedules. The entities are erased only after
    ''' all are exploded, because a call is drawn from its mark and a mark from its rebars.
    ''' </summary>
    Public Shared Sub Run()
        Dim db As Database = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database
        ' The explode overrules do the work, also in a session where AUTOREBAR was not typed.
        AutoRebarOverrules.RegisterAllOverrules(db)

        'Check for valid layers, create new ones if necessary
        AutoRebarLayers.ControllaTutti(db)

        Using trx As Transaction = db.TransactionManager.StartTransaction
            Dim space As BlockTableRecord = db.CurrentSpaceId.GetObject(OpenMode.ForWrite)

            ' Rebars, marks, calls and section bars of the current space
            Dim ids As New List(Of ObjectId)
            For Each id As ObjectId In space
                Dim ent As Entity = id.GetObject(OpenMode.ForRead)
                If (TypeOf ent Is Polyline AndAlso XdataRebar.ContainsRebarXData(ent)) OrElse
                   (TypeOf ent Is Line AndAlso (XdataMark.ContainsMarkXData(ent) OrElse XdataCall.ContainsCallXData(ent) OrElse XdataSecBars.ContainsSecBarsXData(ent))) OrElse
                   (TypeOf ent Is DBPoint AndAlso XdataSecBar.ContainsSecBarXData(ent)) Then
                    ids.Add(id)
                End If
            Next

            ' The explode overrules draw the pieces themselves; whatever comes back in the
            ' collection is added to the space.
            For Each id As ObjectId In ids
                Dim overruled As Entity = id.GetObject(OpenMode.ForRead)
                Dim coll As New DBObjectCollection()
                overruled.Explode(coll)
                For Each ent As Entity In coll
                    space.AppendEntity(ent)
                    trx.AddNewlyCreatedDBObject(ent, True)
                Next
            Next

            For Each id As ObjectId In ids
                id.GetObject(OpenMode.ForWrite).Erase()
            Next

            ' Save changes
            trx.Commit()
        End Using

        ExplodeBBS(db, Utility.CurrentSpaceName(db))
    End Sub

#Region "Bar Bending Schedules"

    ''' <summary>
    ''' Explodes the bar bending schedules of the space into space elements, 
    ''' then erases the schedules.
    ''' </summary>
    Private Shared Sub ExplodeBBS(ByVal db As Database,
                             ByVal spaceName As String)

        ' All explosions and erasures share one transaction and are committed together.
        Using trx As Transaction = db.TransactionManager.StartTransaction

            ' Read Block table
            Dim bt As BlockTable = db.BlockTableId.GetObject(OpenMode.ForRead)

            ' Read Space record
            If Not bt.Has(spaceName) Then
                ' A missing space leaves nothing to do; the empty transaction is committed and
                ' the method returns.
                trx.Commit()
                Return
            End If
            Dim space As BlockTableRecord = bt(spaceName).GetObject(OpenMode.ForWrite)

            ' Read AutoRebar_BBS block definition.
            If bt.Has(Constants.BBS_BTR_Name) Then

                Dim bbsBlock As BlockTableRecord = bt(Constants.BBS_BTR_Name).GetObject(OpenMode.ForRead)
                ' Without the schedule block definition there are no references to explode.
                Dim bbsIds As ObjectIdCollection = bbsBlock.GetBlockReferenceIds(False, False)

                ' Loop in the bar bending schedules
                For Each bbsId As ObjectId In bbsIds
                    ' Get bbs
                    If (bbsId.IsValid And _
                      Not bbsId.IsErased And _
                      Not bbsId.IsNull) Then
                        Dim bbsRef As BlockReference = bbsId.GetObject(OpenMode.ForWrite)
                        ' A schedule on another layout or inside another block stays where it is.
                        If bbsRef.OwnerId <> space.ObjectId Then Continue For

                        ' Explode bbs
                        Dim coll As New DBObjectCollection()
                        ' Explode leaves the reference unchanged and returns new entities that
                        ' belong to no space yet.
                        bbsRef.Explode(coll)

                        ' Add explosion result to space.
                        For Each ent As Entity In coll
                            ' Each piece is put on the exploded-schedule layer, then appended
                            ' and registered with the transaction so it is saved with the
                            ' commit.
                            ent.Layer = AutoRebarLayers.ExplodedBBS.Name
                            space.AppendEntity(ent)
                            trx.AddNewlyCreatedDBObject(ent, True)
                        Next

                        ' Erase Block reference.
                        bbsRef.Erase()
                    End If
                Next
            End If

            ' Save changes
            trx.Commit()
        End Using

    End Sub

#End Region


End Class
