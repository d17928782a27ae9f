' Runs an interactive command that draws a reinforcing bar one section at a time and redraws it
' after every pick. A diameter prompt sets the diameter and the bending radius. An outer loop then
' builds the first section from the start point: either straight to a second vertex, or as an arc
' from two more points, creating a fresh Rebar each time. Once a section exists, an inner loop
' extends that same Rebar with vertices, arcs, angle bends and hooks. The daFare mode, switched by
' keywords, decides which prompt comes next, and Undo can fall back to the first-section stage.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Public Class CommandRebar

    ''' <summary>
    ''' Input modes for the next prompt: a straight vertex, a picked arc, a bend by angle, or a
    ''' hook. daFareDopoCalandratura holds the current one.
    ''' </summary>
    Private Enum daFare
        Vertice
        Calandratura
        Piega
        Gancio
    End Enum

    Public Shared Sub Run()

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument

        ' Runs AutoRebarLayers.ControllaTutti on the drawing's database before any geometry is
        ' created.
        AutoRebarLayers.ControllaTutti(doc.Database)

        ' These settings are read once and reused by every Rebar built below.
        ' Options.Current.Scale is the exception, since it is read again at each construction.
        Dim rebarModality As Rebar.Modality = Options.Current.Rebar.Modality
        Dim includeLocalDimensions As Boolean = Options.Current.Rebar.IncludeLocalDimensions
        Dim isOverruling As Boolean = Options.Current.Rebar.IsOverruling
        Dim hideSettings As New HideData(Options.Current.LocalDimension.Hide45, Options.Current.LocalDimension.Hide90, Options.Current.LocalDimension.Hide135)

        Dim currentRebar As Rebar = Nothing

        ' The diameter is typed in the rebar diameter unit and converted to model units. Every
        ' status other than OK ends the command before anything is drawn.
        Dim pPrResDbl As PromptDoubleResult = EditorAutoRebar.GetDiameter_rebarUnit(Utility.RebarType.Rebar)
        Dim rebarDiameter As Double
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

        ' The bending radius comes from the converted diameter and is reused by every angle bend
        ' and hook added later.
        Dim bendingRadius As Double = Options.Current.Rebar.BendingRadius_ud(rebarDiameter)

        Dim pPrResPts As PromptPointResult = EditorAutoRebar.GetVertice1
        Select Case pPrResPts.Status
            Case PromptStatus.OK

                ' Picked points arrive in the current UCS. Geometry gets the converted global
                ' point, while precedentPoint_L keeps the local one as the base point for the next
                ' prompt.
                Dim startNode_G As New NodeInput(Utility.ToGlobal(pPrResPts.Value, doc))
                Dim precedentPoint_L As Point3d = pPrResPts.Value

                Dim bDraw As Boolean = False

                ' The first-section stage starts in vertex mode. The keywords below move it
                ' between vertex and arc mode.
                Dim daFareDopoCalandratura As daFare = daFare.Vertice

                ' Repeats until a first section has been drawn (bDraw = True). A keyword or a
                ' retried arc prompt just loops back here.
                Do
' Target of the Undo branches: once every section has been removed, they jump here to ask for the
' first section again.
ricomincio:

                    If daFareDopoCalandratura = daFare.Vertice Then

                        ' Each answer here replaces the whole first section rather than extending
                        ' it, so picking again redraws from startNode_G.
                        Dim pPrResPts2 As PromptPointResult = EditorAutoRebar.GetVertice2(precedentPoint_L)

                        Select Case pPrResPts2.Status
                            Case PromptStatus.OK

                                Dim endNode_G As New NodeInput(Utility.ToGlobal(pPrResPts2.Value, doc))

                                ' Any Rebar left from an earlier pass, or from an Undo that
                                ' emptied it, is disposed before a new one takes its place.
                                If Not IsNothing(currentRebar) Then currentRebar.Dispose()

                                currentRebar = New Rebar(doc.Database,
                                                  startNode_G,
                                                  endNode_G,
                                                  Rebar.DefaultDirection,
                                                  rebarDiameter,
                                                  isOverruling,
                                                  rebarModality,
                                                  Options.Current.Scale,
                                                  hideSettings)
                                currentRebar.IncludeLocalDimensions = includeLocalDimensions

                                currentRebar.DrawMe()

                                bDraw = True

                                ' The next prompt's base point is the bar's actual final vertex,
                                ' converted back to local coordinates, rather than the raw picked
                                ' point.
                                precedentPoint_L = Utility.ToLocal(currentRebar.CenterLine.VerticeFinal, doc)

                            Case PromptStatus.Keyword

                                ' Only "Arc" changes the mode. Any other keyword leaves vertex
                                ' mode in place, and the loop asks again.
                                If pPrResPts2.StringResult = "Arc" Then
                                    daFareDopoCalandratura = daFare.Calandratura
                                End If

                            ' Esc at the second vertex ends the command, disposing any Rebar kept
                            ' from a previous pass.
                            Case PromptStatus.Cancel
                                If Not IsNothing(currentRebar) Then

                                    currentRebar.Dispose()
                                End If
                                Exit Sub

                            Case PromptStatus.None
                                If Not IsNothing(currentRebar) Then currentRebar.Dispose()
                                Exit Sub

                            Case Else
                                Exit Sub
                        End Select

                    Else

                        ' An arc as the first section needs two more picks. The second pick's
                        ' prompt is based on the last point, and the third pick's prompt on the
                        ' second pick.
                        Dim pPrResPts2 As PromptPointResult = EditorAutoRebar.GetCalandratura2di3(precedentPoint_L)
                        Dim curvedPoint1 As Point3d
                        Select Case pPrResPts2.Status
                            Case PromptStatus.OK
                                curvedPoint1 = pPrResPts2.Value

                                Dim pPrResPts3 As PromptPointResult = EditorAutoRebar.GetCalandratura3di3(curvedPoint1)
                                Select Case pPrResPts3.Status
                                    Case PromptStatus.OK

                                        ' The two picks go to TwoNodesCurvedSectionInput in global
                                        ' coordinates. The start node still comes from
                                        ' startNode_G.
                                        Dim node2a_G As New TwoNodesCurvedSectionInput(Utility.ToGlobal(pPrResPts2.Value, doc),
                                                                                       Utility.ToGlobal(pPrResPts3.Value, doc))

                                        If Not IsNothing(currentRebar) Then

                                            currentRebar.Dispose()
                                        End If

                                        currentRebar = New Rebar(doc.Database,
                                                          startNode_G,
                                                          node2a_G,
                                                          Rebar.DefaultDirection,
                                                          rebarDiameter,
                                                          isOverruling,
                                                          rebarModality,
                                                          Options.Current.Scale,
                                                          hideSettings)
                                        currentRebar.IncludeLocalDimensions = includeLocalDimensions

                                        currentRebar.DrawMe()

                                        bDraw = True

                                        precedentPoint_L = Utility.ToLocal(currentRebar.CenterLine.VerticeFinal, doc)

                                    Case PromptStatus.Keyword

                                        ' "Node" goes back to a straight first section. "Undo"
                                        ' stays in arc mode, so the next pass asks for the second
                                        ' point again.
                                        If pPrResPts3.StringResult = "Node" Then

                                            daFareDopoCalandratura = daFare.Vertice

                                        ElseIf pPrResPts3.StringResult = "Undo" Then

                                            daFareDopoCalandratura = daFare.Calandratura

                                        End If

                                    ' Esc at the third point does not end the command. It returns
                                    ' to the second-point prompt of the arc.
                                    Case PromptStatus.Cancel
                                        daFareDopoCalandratura = daFare.Calandratura

                                    Case PromptStatus.None
                                        Exit Sub

                                    Case Else
                                        Exit Sub
                                End Select


                            ' Only "Node" is acted on here. Other keywords keep arc mode and
                            ' repeat the same prompt.
                            Case PromptStatus.Keyword
                                If pPrResPts2.StringResult = "Node" Then

                                    daFareDopoCalandratura = daFare.Vertice

                                End If

                            ' Esc at the arc's second point ends the command without a disposal
                            ' step.
                            Case PromptStatus.Cancel
                                Exit Sub

                            Case PromptStatus.None
                                Exit Sub

                            Case Else
                                Exit Sub
                        End Select

                    End If

                    ' Continuation stage: the Rebar created above is now extended in place instead
                    ' of being recreated.
                    If bDraw = True Then

                        ' Each continuation starts in vertex mode, whatever mode produced the
                        ' first section.
                        daFareDopoCalandratura = daFare.Vertice
                        ' bEndDelleBarre is set by Enter or Esc at the vertex or arc prompt.
                        ' bContinua is set by Esc at the hook prompt. Either one ends this loop,
                        ' and since bDraw is True the outer loop ends too.
                        Dim bEndDelleBarre As Boolean = False
                        Dim bContinua As Boolean = False

                        Do

                            If daFareDopoCalandratura = daFare.Vertice Then

                                Dim pPrResPts4 As PromptPointResult = EditorAutoRebar.GetVerticeSuccessivo(precedentPoint_L)

                                Select Case pPrResPts4.Status
                                    Case PromptStatus.OK
                                        ' The bar is extended in three steps: erase the drawn bar,
                                        ' append a section with BuildMe, then draw it again. Arcs,
                                        ' bends and hooks below use the same order.
                                        currentRebar.EraseMe()
                                        Dim ptEndNodeGlobal As New NodeInput(Utility.ToGlobal(pPrResPts4.Value, doc))
                                        currentRebar.BuildMe(ptEndNodeGlobal)
                                        currentRebar.DrawMe()
                                        precedentPoint_L = Utility.ToLocal(currentRebar.CenterLine.VerticeFinal, doc)

                                    Case PromptStatus.Keyword
                                        If pPrResPts4.StringResult = "Arc" Then

                                            daFareDopoCalandratura = daFare.Calandratura

                                        ElseIf pPrResPts4.StringResult = "Bending" Then

                                            daFareDopoCalandratura = daFare.Piega

                                        ElseIf pPrResPts4.StringResult = "Hook" Then

                                            daFareDopoCalandratura = daFare.Gancio

                                        ElseIf pPrResPts4.StringResult = "Undo" Then

                                            ' EraseMe runs before RemoveLast, so the drawing being
                                            ' removed still matches the geometry that was drawn.
                                            currentRebar.EraseMe()
                                            ' Undo drops the last step of both centerlines. If none remain,
                                            ' bDraw is cleared so the outer loop asks for the
                                            ' first segment again.
                                            currentRebar.RemoveLast()

                                            If currentRebar.CenterLine.Count = 0 Then

                                                daFareDopoCalandratura = daFare.Vertice
                                                ' pPrResPts.Value is the very first picked point in
                                                ' local coordinates, so the first-section prompt is
                                                ' based on the bar's start again.
                                                precedentPoint_L = pPrResPts.Value

                                                bDraw = False
                                                GoTo ricomincio

                                            Else

                                                ' With sections left, the base point goes back to
                                                ' the new final vertex and the shortened bar is
                                                ' drawn.
                                                precedentPoint_L = Utility.ToLocal(currentRebar.CenterLine.VerticeFinal, doc)
                                                currentRebar.DrawMe()
                                            End If

                                            ' Undo always leaves the loop in vertex mode for the
                                            ' next prompt.
                                            daFareDopoCalandratura = daFare.Vertice

                                        End If

                                    Case PromptStatus.None
                                        bEndDelleBarre = True

                                    Case PromptStatus.Cancel
                                        bEndDelleBarre = True

                                    Case Else
                                        Exit Sub
                                End Select

                            ElseIf daFareDopoCalandratura = daFare.Calandratura Then


                                ' A single picked point defines the next arc, which starts at the
                                ' current final vertex.
                                Dim pPrResPts2 As PromptPointResult = EditorAutoRebar.GetCalandratura(precedentPoint_L)
                                Dim curvedPoint1 As Point3d
                                Select Case pPrResPts2.Status
                                    Case PromptStatus.OK

                                        currentRebar.EraseMe()
                                        curvedPoint1 = pPrResPts2.Value
                                        ' Unlike the first-section arc, only one point is passed
                                        ' here, through SingleNodeCurvedSectionInput.
                                        Dim curvedNodeG As New SingleNodeCurvedSectionInput(Utility.ToGlobal(curvedPoint1, doc))
                                        currentRebar.BuildMe(curvedNodeG)
                                        currentRebar.DrawMe()
                                        precedentPoint_L = Utility.ToLocal(currentRebar.CenterLine.VerticeFinal, doc)

                                        ' After one arc the mode goes back to vertex, so each
                                        ' further arc has to be requested with the keyword again.
                                        daFareDopoCalandratura = daFare.Vertice


                                    Case PromptStatus.Keyword
                                        If pPrResPts2.StringResult = "Node" Then

                                            daFareDopoCalandratura = daFare.Vertice

                                        ElseIf pPrResPts2.StringResult = "Bending" Then

                                            daFareDopoCalandratura = daFare.Piega

                                        ElseIf pPrResPts2.StringResult = "Hook" Then

                                            daFareDopoCalandratura = daFare.Gancio

                                        ElseIf pPrResPts2.StringResult = "Undo" Then

                                            ' Undo here only leaves arc mode. No section is
                                            ' removed.
                                            daFareDopoCalandratura = daFare.Vertice

                                        End If

                                    Case PromptStatus.None
                                        bEndDelleBarre = True

                                    Case PromptStatus.Cancel
                                        bEndDelleBarre = True

                                    Case Else
                                        Exit Sub

                                End Select

                            ElseIf daFareDopoCalandratura = daFare.Piega Then

                                ' The bend angle is typed in degrees.
                                Dim pPrResAng As PromptDoubleResult = EditorAutoRebar.GetPiega()
                                Dim bendAngle_rad As Double
                                Select Case pPrResAng.Status
                                    Case PromptStatus.OK
                                        ' Conversion to radians, for example 90 becomes π/2 ≈
                                        ' 1.5708 and -45 becomes ≈ -0.7854.
                                        bendAngle_rad = pPrResAng.Value * Math.PI / 180

                                        ' Angles beyond ±360° are rejected by staying in bend
                                        ' mode, so the prompt repeats. For example, 400° gives ≈
                                        ' 6.98 rad, which is more than 2π ≈ 6.283.
                                        If bendAngle_rad < -2 * Math.PI Or bendAngle_rad > 2 * Math.PI Then
                                            daFareDopoCalandratura = daFare.Piega
                                        Else
                                            currentRebar.EraseMe()
                                            ' The bend uses the typed angle with the standard
                                            ' bending radius computed from the diameter at the
                                            ' start.
                                            Dim newRequest As New AngleRadiusCurvedSectionInput(bendAngle_rad, bendingRadius)
                                            currentRebar.BuildMe(newRequest)
                                            currentRebar.DrawMe()
                                            precedentPoint_L = Utility.ToLocal(currentRebar.CenterLine.VerticeFinal, doc)

                                            daFareDopoCalandratura = daFare.Vertice
                                        End If

                                    Case PromptStatus.Keyword
                                        If pPrResAng.StringResult = "Node" Then

                                            daFareDopoCalandratura = daFare.Vertice

                                        ElseIf pPrResAng.StringResult = "Arc" Then

                                            daFareDopoCalandratura = daFare.Calandratura

                                        ElseIf pPrResAng.StringResult = "Hook" Then

                                            daFareDopoCalandratura = daFare.Gancio

                                        ElseIf pPrResAng.StringResult = "Undo" Then

                                            ' Undo in bend mode removes the last section like
                                            ' vertex-mode Undo. If sections remain, the mode stays
                                            ' on bend, so the angle prompt comes back.
                                            currentRebar.EraseMe()
                                            currentRebar.RemoveLast()
                                            If currentRebar.CenterLine.Count = 0 Then
                                                daFareDopoCalandratura = daFare.Vertice

                                                precedentPoint_L = pPrResPts.Value

                                                bDraw = False
                                                GoTo ricomincio
                                            Else
                                                currentRebar.DrawMe()
                                                precedentPoint_L = Utility.ToLocal(currentRebar.CenterLine.VerticeFinal, doc)
                                            End If

                                        End If

                                    ' Esc at the angle prompt returns to vertex mode instead of
                                    ' ending the command.
                                    Case PromptStatus.Cancel
                                        daFareDopoCalandratura = daFare.Vertice

                                    ' Every other status, including Enter with no value, leaves
                                    ' the command here.
                                    Case Else
                                        Exit Sub
                                End Select

                            ElseIf daFareDopoCalandratura = daFare.Gancio Then

                                ' The hook prompt returns a plain PromptResult, and the choice is
                                ' read from StringResult with an OK status.
                                Dim pPrResAng As PromptResult = EditorAutoRebar.GetGancio
                                Dim bendAngle As Double
                                Select Case pPrResAng.Status
                                    Case PromptStatus.OK
                                        If pPrResAng.StringResult = "Right" Or pPrResAng.StringResult = "Left" Then

                                            ' A hook is a 180° turn at the bending radius. "Right"
                                            ' turns by -π and "Left" by +π.
                                            If pPrResAng.StringResult = "Right" Then bendAngle = -Math.PI Else bendAngle = Math.PI

                                            currentRebar.EraseMe()
                                            Dim newRequest As New AngleRadiusCurvedSectionInput(bendAngle, bendingRadius)
                                            currentRebar.BuildMe(newRequest)
                                            currentRebar.DrawMe()
                                            precedentPoint_L = Utility.ToLocal(currentRebar.CenterLine.VerticeFinal, doc)

                                            daFareDopoCalandratura = daFare.Vertice

                                        ElseIf pPrResAng.StringResult = "Undo" Then

                                            ' Undo at the hook prompt only goes back to vertex
                                            ' mode. Nothing is removed.
                                            daFareDopoCalandratura = daFare.Vertice

                                        End If

                                    ' Esc at the hook prompt ends the inner loop, and with it the
                                    ' command.
                                    Case PromptStatus.Cancel
                                        bContinua = True

                                    Case Else
                                        Exit Sub
                                End Select

                            End If

                        Loop Until bEndDelleBarre = True Or bContinua = True

                    End If

                Loop Until bDraw = True

                ' Reached once the bar is finished. The last Rebar instance is disposed here.
                If Not IsNothing(currentRebar) Then currentRebar.Dispose()

            ' Enter or Esc at the first vertex ends the command with nothing created.
            Case PromptStatus.None
            Case PromptStatus.Cancel
        End Select

    End Sub

End Class
