Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports zalranex.AutoRebar
Imports Xunit

''' <summary>The drawing database the commands store their results in: transactions, xdata, handles, explode.</summary>
Public Class DatabaseTests

    <Fact>
    Public Sub SecBarsAndRebarStoreTheirXDataAndListBoth()
        Dim output As String = Drawing.Run("AUTOREBAR", "SECBARS", "12", "150", "0,0", "1,0",
                                           "REBAR", "12", "0,0", "1,0", "1,1", "", "LIST", "ALL", "")
        Dim line As Line = Assert.Single(Drawing.Entities(Of Line)())
        Assert.Equal("AutoRebar - SecBars", line.Layer)
        Dim data As New XdataSecBars
        Assert.True(data.Read(line))
        Assert.Equal(0.012, data.Diameter_ud, 9)
        Assert.Equal(SecBars.SpacingMode.FixedSpacing, data.Mode)
        Assert.Equal(0.15, data.Spacing_ud, 9)

        Dim pl As Polyline = Assert.Single(Drawing.Entities(Of Polyline)())
        Assert.Equal("AutoRebar - Rebars", pl.Layer)
        Assert.Equal({New Point3d(0, 0, 0), New Point3d(1, 0, 0), New Point3d(1, 1, 0)},
                     Enumerable.Range(0, pl.NumberOfVertices).Select(Function(i) pl.GetPoint3dAt(i)))
        Dim bar As Rebar = Rebar.GetRebar(pl.Database, pl)
        Assert.Equal(0.012, bar.Diameter_ud, 9)
        Assert.Equal(Rebar.Modality.DoubleLine, bar.CurrentModality)
        Assert.True(bar.IncludeLocalDimensions)
        Assert.Equal(50, bar.Scale)
        Assert.Equal(New Vector3d(1, 0, 0), bar.Direction)
        Assert.Equal({False, True, True}, {bar.HideData.Hide45, bar.HideData.Hide90, bar.HideData.Hide135})
        Assert.Equal({SpecialEnd.SpecialEndType.None, SpecialEnd.SpecialEndType.None}, {bar.SpecialEnd1Type, bar.SpecialEnd2Type})

        Assert.Contains("Handle: " & line.Handle.ToString(), output)
        Assert.Contains("Handle: " & pl.Handle.ToString(), output)
    End Sub

    <Fact>
    Public Sub ChangesInNestedTransactionsAreFinalAtTheOutermostCommitAndUndoneByAnAbort()
        Drawing.Run("AUTOREBAR", "REBAR", "12", "0,0", "1,0", "")
        Dim pl As Polyline = Assert.Single(Drawing.Entities(Of Polyline)())
        Dim db As Database = pl.Database
        Dim modified As New List(Of ObjectId)
        AddHandler db.ObjectModified, Sub(sender, e) modified.Add(e.DBObject.Id)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            tr.GetObject(pl.Id, OpenMode.ForWrite).XData = New ResultBuffer(New TypedValue(1001, "ACAD"), New TypedValue(1000, "kept"))
            ' Write opens the bar for write in a nested transaction of its own and commits it.
            Assert.True(Rebar.TryAddLinkedHandleToRebar(db, pl.Handle, New Handle(&H1A)))
            Assert.Empty(modified)
            tr.Commit()
        End Using
        Assert.Equal({pl.Id}, modified)

        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Assert.True(Rebar.TryAddLinkedHandleToRebar(db, pl.Handle, New Handle(&H2B)))
        End Using
        Assert.Equal({pl.Id}, modified)
        Assert.Equal({New Handle(&H1A)}, Rebar.TryToGetRebarFromHandle(db, pl.Handle).LinkedHandles)
        Assert.Equal({"kept"}, Drawing.XValues(pl, "ACAD"))

        ' Setting the same xdata again still counts as a modification.
        Assert.True(Utility.TryRegen(db, pl.Handle))
        Assert.Equal({pl.Id, pl.Id}, modified)
    End Sub

    <Fact>
    Public Sub AnErasedBarIsFoundByItsHandleButNotUsed()
        Dim output As String = Drawing.Run("AUTOREBAR", "REBAR", "12", "0,0", "1,0", "", "LIST", "L", "", "EXPLODE", "L", "")
        Dim handle As Handle = Utility.GetHandle(Regex.Match(output, "Handle: (\w+)").Groups(1).Value)
        Dim pl As Polyline = Assert.Single(Drawing.Entities(Of Polyline)())
        Assert.NotEqual(handle, pl.Handle)
        Dim id As ObjectId
        Assert.True(pl.Database.TryGetObjectId(handle, id))
        Assert.True(id.IsErased)
        Assert.Null(Rebar.TryToGetRebarFromHandle(pl.Database, handle))
        Assert.False(Utility.TryRegen(pl.Database, handle))
    End Sub

    <Fact>
    Public Sub ExplodeAllExplodesTheScheduleBlockIntoPlacedCopies()
        Dim output As String = Drawing.Run("AUTOREBAR", "BBS", "2,1", "EXPLODEALL", "REGEN")
        Assert.Empty(Drawing.Entities(Of BlockReference)())
        Dim pieces As List(Of Entity) = Drawing.Entities(Of Entity)()
        Dim db As Database = pieces(0).Database
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim block As BlockTableRecord = tr.GetObject(bt("AutoRebar_BBS"), OpenMode.ForRead)
            Assert.Equal(block.Cast(Of ObjectId)().Count(), pieces.Count)
        End Using
        Assert.All(pieces, Sub(e) Assert.Equal("AutoRebar - exploded BBS", e.Layer))
        Assert.Contains("LWPOLYLINE [AutoRebar - exploded BBS] (2,1) (2,0.4) (2.8,0.4) (2.8,1) (2,1)", output)
    End Sub

End Class
