Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Builds a support chair from a diameter, three dimensions and an insertion point, all entered
''' by the user.
''' </summary>
Public Class CommandChair

    Public Shared Sub Run()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        'Check for valid layers, create new ones if necessary
        AutoRebarLayers.ControllaTutti(doc.Database)
        ' The rebar can have a line, thick line or a tube-like shape.
        Dim myModality As Rebar.Modality = Options.Current.Rebar.Modality
        Dim myIncludeLocalDimensions As Boolean = Options.Current.Rebar.IncludeLocalDimensions
        Dim isOverruling As Boolean = Options.Current.Rebar.IsOverruling
        ' This struct contains information for which rebar sides the local dimension shall be suppressed (Partial dimensions 45, 90, 135 degrees)
        Dim suppressData As New HideData(True, Options.Current.LocalDimension.Hide90, True)
        ' The UCS x direction is taken from the working database, not from doc.Database.
        Dim ucsxdirglobal As Vector3d = HostApplicationServices.WorkingDatabase.Ucsxdir

        ' Get rebar diameter
        Dim diameterResult As PromptDoubleResult = EditorAutoRebar.GetDiameter_rebarUnit(Utility.RebarType.Chair)
        Dim D_m As Double ' Diameter as defined in the AREB manual. Converted from rebarUnits to model Units.
        Select Case diameterResult.Status
            Case PromptStatus.OK
                ' Only the diameter is converted, from rebar diameter units to model units.
                D_m = Units.Convert(diameterResult.Value, Options.Current.Units.RebarDiameterUnit, Options.Current.Units.ModelUnit)
            Case PromptStatus.None
                Exit Sub
            Case PromptStatus.Cancel
                Exit Sub
            Case Else
                Exit Sub
        End Select
        ' compute bend radius
        Dim bendradius As Double = Options.Current.Rebar.BendingRadius_ud(D_m)
        ' Get feet length
        Dim flresult As PromptDoubleResult = EditorAutoRebar.GetChairDimension_ud(Chair.WhichDimension.FeetLength)
        Dim feetlength As Double ' Feet Length as defined in the AREB manual. It is measured parallel to each body side
        Select Case flresult.Status
            Case PromptStatus.OK
                feetlength = flresult.Value
            Case PromptStatus.None
                Exit Sub
            Case PromptStatus.Cancel
                Exit Sub
            Case Else
                Exit Sub
        End Select
        ' Get body height
        Dim bhresult As PromptDoubleResult = EditorAutoRebar.GetChairDimension_ud(Chair.WhichDimension.BodyHeigth)
        Dim bheigth As Double ' Body Heigth as defined in the AREB manual
        Select Case bhresult.Status
            Case PromptStatus.OK
                bheigth = bhresult.Value
            Case PromptStatus.None
                Exit Sub
            Case PromptStatus.Cancel
                Exit Sub
            Case Else
                Exit Sub
        End Select
        ' Get body width
        Dim bwresult As PromptDoubleResult = EditorAutoRebar.GetChairDimension_ud(Chair.WhichDimension.BodyWidth)
        Dim bwidth As Double ' Body Width as defined in the AREB manual
        Select Case bwresult.Status
            Case PromptStatus.OK
                bwidth = bwresult.Value
            Case PromptStatus.None
                Exit Sub
            Case PromptStatus.Cancel
                Exit Sub
            Case Else
                Exit Sub
        End Select


        Dim insertionpointglobal As Point3d
        Dim inspointresult As PromptPointResult
        ' Every prompt above exits on anything but OK, so nothing is drawn until all five
        ' inputs are accepted.
        inspointresult = EditorAutoRebar.GetVertice1
        Select Case inspointresult.Status
            Case PromptStatus.OK
                insertionpointglobal = Utility.ToGlobal(inspointresult.Value, doc)
            Case PromptStatus.None
                Exit Sub
            Case PromptStatus.Cancel
                Exit Sub
            Case Else
                Exit Sub
        End Select

        ' Main part: each function has a specific task
        Dim mychair As New Chair(doc.Database, D_m, feetlength, bheigth, bwidth, insertionpointglobal, ucsxdirglobal, isOverruling, myModality, Options.Current.Scale, suppressData, Options.Current.Rebar.IncludeLocalDimensions)
        mychair.DrawMe()
    End Sub
End Class
