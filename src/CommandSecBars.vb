' Places a row of secondary bars between two picked points. It asks for a diameter, then for
' either a center spacing or a bar count; a keyword at either prompt switches to the other.
' precedentToDo records which one was answered and later chooses the matching SecBars constructor.
' Enter or Esc at the points ends the command quietly.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Public Class CommandSecBars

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

        ' The command starts by asking for spacing. The label below lets a keyword re-enter the
        ' Select with the other choice.
        Dim precedentToDo As todo = todo.spacing
        Dim spacing As Double
        Dim number As Integer

askValue:
        Select Case precedentToDo
            Case todo.spacing
                ' ask for center spacing
                Dim pPrResSpacing As PromptDoubleResult = EditorAutoRebar.GetSpacing_mm(doc)
                Select Case pPrResSpacing.Status
                    Case PromptStatus.OK
                        ' Spacing is converted from the spacing unit to model units. A bar count
                        ' needs no conversion.
                        spacing = Units.Convert(pPrResSpacing.Value, Options.Current.Units.SpacingUnit, Options.Current.Units.ModelUnit)
                    ' Any keyword switches to count mode, and a keyword in count mode switches
                    ' back, so the user can toggle as often as needed.
                    Case PromptStatus.Keyword
                        precedentToDo = todo.number
                        GoTo askValue
                    Case Else
                        Exit Sub
                End Select

            Case todo.number
                ' ask for number of bars
                Dim pPrResNumber As PromptIntegerResult = EditorAutoRebar.GetNumberOfBars(doc)
                Select Case pPrResNumber.Status
                    Case PromptStatus.OK
                        number = pPrResNumber.Value
                    Case PromptStatus.Keyword
                        precedentToDo = todo.spacing
                        GoTo askValue
                    Case Else
                        Exit Sub
                End Select

        End Select

        Dim pPrResPnt As PromptPointResult = EditorAutoRebar.GetInsertionPoint(False)

        Select Case pPrResPnt.Status
            Case PromptStatus.OK

                ' The local pick is the base point for the end-point prompt. The converted global
                ' point is passed to SecBars.
                Dim pt_model As Point3d = pPrResPnt.Value
                Dim pt_g As Point3d = Utility.ToGlobal(pPrResPnt.Value, doc)
                Dim pPrResPnt2 As PromptPointResult = EditorAutoRebar.GetEndPoint(pt_model)

                Select Case pPrResPnt2.Status
                    Case PromptStatus.OK
                        Dim secondPoint_g As Point3d = Utility.ToGlobal(pPrResPnt2.Value, doc)

                        ' The two constructors differ in argument order: the spacing version takes
                        ' spacing before isOverruling, and the count version takes number last.
                        Select Case precedentToDo
                            Case todo.spacing
                                Dim secondaryBars As New SecBars(db, pt_g, secondPoint_g, diameter, spacing, isOverruling)
                                secondaryBars.DrawMe()
                            Case todo.number
                                Dim secondaryBars As New SecBars(db, pt_g, secondPoint_g, diameter, isOverruling, number)
                                secondaryBars.DrawMe()
                        End Select

                    Case PromptStatus.None
                    Case PromptStatus.Cancel
                End Select

            Case PromptStatus.None
            Case PromptStatus.Cancel
        End Select


    End Sub

End Class
