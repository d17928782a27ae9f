#Region "Imports"

Imports Autodesk.AutoCAD.DatabaseServices

#End Region
Partial Public Class Mark

    ''' <summary>
    ''' Rebuilds the mark strings and DBObjects from the current values. Nothing is done until the
    ''' constructor has set the database and the grouping data. The objects are laid out as
    ''' MarkObjects lays out a call: the circled number at StartPoint, then the texts along the
    ''' direction to EndPoint, with the display options of a mark.
    ''' </summary>
    Private Sub SetMe()
        If Database Is Nothing OrElse GroupData Is Nothing Then Exit Sub

        mMarkStrings = New MarkStrings(GroupData.n, GroupData.a, GroupData.b, Diameter_mm, GroupData.Spacing_ud, IsVariable,
                                       StartLength_mm, EndLength_mm, NumberOfBars, GroupData.Extension_ud, Notes, GetErrorMessage())

        ' The objects of an earlier call are replaced.
        For Each o As DBObject In DBObjects
            o.Dispose()
        Next
        DBObjects.Clear()
        Dim mkObjs As New MarkObjects(Database, MarkNumber.ToString, mMarkStrings.GetStrings(New MarkDisplayOptions),
                                      Options.Current.Mark.TextHeight_ud(Scale), Styles.TextStyle.Id(Database), StartPoint, EndPoint)
        For Each obj As DBObject In mkObjs.DBObjects
            DBObjects.Add(obj)
            ' The only polyline is the outline of the circled number.
            If TypeOf obj Is Polyline Then mcirclePolyline = obj
        Next
        mIsValid = True
    End Sub

End Class
