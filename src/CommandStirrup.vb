' Draws a rectangular stirrup inside a concrete section given by two opposite corners. It asks for
' the diameter and the cover, both typed in the rebar diameter unit and converted to model units.
' The hook length is derived from the converted diameter. Stirrup computes the shape from these
' values and reports through IsValid whether it fits. Only a valid stirrup is drawn; otherwise a
' message is written.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Public Class CommandStirrup

    Public Shared Sub Run()

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument

        AutoRebarLayers.ControllaTutti(doc.Database)

        Dim rebarModality As Rebar.Modality = Options.Current.Rebar.Modality
        Dim includeLocalDimensions As Boolean = Options.Current.Rebar.IncludeLocalDimensions
        Dim isOverruling As Boolean = Options.Current.Rebar.IsOverruling
        Dim hideSettings As New HideData(Options.Current.LocalDimension.Hide45, Options.Current.LocalDimension.Hide90, Options.Current.LocalDimension.Hide135)

        Dim scale As Double = Options.Current.Scale
        Dim rebarDirection As Vector3d = Rebar.DefaultDirection
        Dim hookPosition As Stirrup.HookMark = Options.Current.Rebar.StirrupHookPosition
        Dim rebarDiameter As Double
        Dim cover As Double
        Dim concreteCorner1_g As Point3d
        Dim hookLength As Double

        Dim pPrResDbl As PromptDoubleResult = EditorAutoRebar.GetDiameter_rebarUnit(Utility.RebarType.Stirrup)
        Select Case pPrResDbl.Status
            Case PromptStatus.OK
                rebarDiameter = Units.Convert(pPrResDbl.Value, Options.Current.Units.RebarDiameterUnit, Options.Current.Units.ModelUnit)
            Case PromptStatus.None
                Exit Sub
            Case PromptStatus.Cancel
                Exit Sub
            Case Else
                Exit Sub
        End Select

        ' The hook length is computed from the diameter already converted to model units, so it
        ' follows that unit.
        hookLength = Options.Current.Rebar.HookLength_ud(rebarDiameter)

        Dim pPrResDbl2 As PromptDoubleResult = EditorAutoRebar.GetConcreteCover_rebarUnits
        Select Case pPrResDbl2.Status
            Case PromptStatus.OK
                ' The cover is typed in the same unit as the diameter and converted with the same
                ' pair of units.
                cover = Units.Convert(pPrResDbl2.Value, Options.Current.Units.RebarDiameterUnit, Options.Current.Units.ModelUnit)
            Case PromptStatus.None
                Exit Sub
            Case PromptStatus.Cancel
                Exit Sub
            Case Else
                Exit Sub
        End Select

        Dim pPrResPts As PromptPointResult = EditorAutoRebar.GetConcreteCorner1()

        Select Case pPrResPts.Status
            Case PromptStatus.OK

                concreteCorner1_g = Utility.ToGlobal(pPrResPts.Value, doc)

                ' The second corner's prompt takes the first corner's local point as its base.
                Dim pPrResPts2 As PromptPointResult = EditorAutoRebar.GetConcreteCorner2(pPrResPts.Value)

                Select Case pPrResPts2.Status
                    Case PromptStatus.OK
                        Dim concreteCorner2_g As Point3d = Utility.ToGlobal(pPrResPts2.Value, doc)
                        ' The stirrup is created in HostApplicationServices.WorkingDatabase and
                        ' oriented by Rebar.DefaultDirection.
                        Dim newStirrup As New Stirrup(HostApplicationServices.WorkingDatabase, rebarDiameter, cover, concreteCorner1_g, concreteCorner2_g, Rebar.DefaultDirection, isOverruling, rebarModality, scale, hideSettings, hookPosition, hookLength)

                        ' IsValid is false when the corners leave no room for a stirrup of this
                        ' diameter, and then nothing is drawn.
                        If newStirrup.IsValid Then

                            newStirrup.DrawMe()

                        Else

                            doc.Editor.WriteMessage(vbCrLf & "Concrete corners are too close together for this diameter. No stirrup has been drawn.")

                        End If

                    Case PromptStatus.Cancel
                    Case PromptStatus.None

                End Select

            ' Enter or Esc at the first corner ends the command with nothing created.
            Case PromptStatus.None

            Case PromptStatus.Cancel

        End Select

    End Sub

End Class
