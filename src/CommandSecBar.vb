' Places one secondary bar: it asks for a diameter in rebar units, converts it to model units,
' asks for an insertion point, and builds and draws a SecBar there. Any status other than OK at
' either prompt ends the command without drawing.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Public Class CommandSecBar

    Public Shared Sub Run()

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim isOverruling As Boolean = Options.Current.Rebar.IsOverruling

        AutoRebarLayers.ControllaTutti(db)

        Dim pPrResDbl As PromptDoubleResult = EditorAutoRebar.GetDiameter_rebarUnit(Utility.RebarType.Rebar)
        Dim diameter As Double
        Select Case pPrResDbl.Status
            Case PromptStatus.OK
                diameter = Units.Convert(pPrResDbl.Value, Options.Current.Units.RebarDiameterUnit, Options.Current.Units.ModelUnit)
            Case PromptStatus.None
                Exit Sub
            Case PromptStatus.Cancel
                Exit Sub
            Case Else
                Exit Sub
        End Select

        Dim pPrResPnt As PromptPointResult = EditorAutoRebar.GetInsertionPoint(False)
        Select Case pPrResPnt.Status
            Case PromptStatus.OK

                Dim insPoint_g As Point3d = Utility.ToGlobal(pPrResPnt.Value, doc)
                ' The bar direction is the X axis turned about Z by the angle from
                ' Utility.UcsAngle. For example, with a 30° value the bar points 30° from the
                ' global X axis.
                Dim rebarDirection As Vector3d = Vector3d.XAxis.RotateBy(Utility.UcsAngle(doc), Vector3d.ZAxis)

                Dim newSecondaryBar As New SecBar(db, insPoint_g, rebarDirection, diameter, isOverruling)
                newSecondaryBar.DrawMe(db)

        End Select


    End Sub

End Class
