' Places a new mark for one rebar, or for a pair of rebars when the Variable keyword is given. The
' first rebar comes from a single preselected rebar polyline or from a pick. A loop driven by
' daFare then asks for the insertion point, optionally a second rebar, and a direction point. The
' mark gets the next free number from the configured starting mark, an empty description and the
' current option scale.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Class for the command Mark.
''' </summary>
Public Class CommandMark

    ''' <summary>
    ''' States of the prompt loop in Run, each naming which answer is asked next.
    ''' </summary>
    Private Enum daFare
        startPoint
        secondRebar
        endPoint
    End Enum

    Public Shared Sub Run()
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument

        'Check for valid layers, create new ones if necessary
        Call AutoRebarLayers.ControllaTutti(doc.Database)

        Dim isOverruling As Boolean = Options.Current.Rebar.IsOverruling
        ' Becomes True only after a second rebar is picked through the Variable keyword, and then
        ' selects the two-handle Mark constructor.
        Dim haSecondaBarra As Boolean = False
        Dim lastRebarHandle As Handle
        Dim rebarId As ObjectId
        Dim secondRebarHandle As Handle
        Dim Status As PromptStatus
        Dim insertionPoint_ucs As Point3d
        Dim insertionPoint As Point3d

        Dim selected As Boolean = False
        ' A preselection counts only if it is exactly one Polyline with rebar xdata; otherwise the
        ' user is asked to pick a rebar.
        Dim selectionResult As PromptSelectionResult = doc.Editor.SelectImplied
        Status = selectionResult.Status
        If Status = PromptStatus.OK Then
            If selectionResult.Value.Count = 1 Then
                Using trx = doc.TransactionManager.StartTransaction
                    Dim obj As Entity = selectionResult.Value(0).ObjectId.GetObject(OpenMode.ForRead)
                    If TypeOf obj Is Polyline Then
                        If XdataRebar.ContainsRebarXData(obj) Then
                            selected = True
                            rebarId = obj.Id
                        End If
                    End If
                    trx.Commit()
                End Using
            End If
        End If

        If selected = False Then
            Dim rebarResult1 As PromptEntityResult = EditorAutoRebar.GetRebar()
            Status = rebarResult1.Status
            If Status = PromptStatus.OK Then
                selected = True
                rebarId = rebarResult1.ObjectId
            Else
                ' Without a rebar there is nothing to mark, so every non-OK status ends the
                ' command.
                Exit Sub
            End If
        End If
        If selected Then
            ' The mark receives handles rather than ObjectIds; an AutoCAD handle stays the same
            ' when the drawing is saved and reopened.
            lastRebarHandle = rebarId.Handle

            Dim daFareEnum As daFare = daFare.startPoint
            Dim keepAsking As Boolean = True
            ' Example: the user types Variable, picks a second rebar, gives the insertion point,
            ' then the direction point; the states run startPoint, secondRebar, startPoint,
            ' endPoint, and the loop ends after drawing.
            While keepAsking

                Select Case daFareEnum
                    Case daFare.startPoint
                        ' dovrebbe essere il punto di accoppiamento del mark
                        Dim pointResult1 As PromptPointResult = EditorAutoRebar.GetInsertionPoint(True)

                        Status = pointResult1.Status
                        If Status = PromptStatus.OK Then
                            ' The UCS value is the base of the direction prompt; the world
                            ' point is passed to the mark.
                            insertionPoint_ucs = pointResult1.Value
                            insertionPoint = Utility.ToGlobal(pointResult1.Value, doc)
                            daFareEnum = daFare.endPoint
                        ElseIf Status = PromptStatus.Keyword Then
                            ' Any other keyword leaves the state at startPoint, so the insertion
                            ' point is simply asked again.
                            If pointResult1.StringResult = "Variable" Then
                                daFareEnum = daFare.secondRebar
                            End If
                        ElseIf Status = PromptStatus.None Then
                            Exit Sub
                        ElseIf Status = PromptStatus.Cancel Then
                            Exit Sub
                        Else
                            GoTo ExitCommand
                        End If
                    Case daFare.secondRebar
                        Dim rebarResult2 As PromptEntityResult = EditorAutoRebar.Get2ndRebar()
                        Status = rebarResult2.Status

                        If Status = PromptStatus.OK Then
                            haSecondaBarra = True
                            secondRebarHandle = rebarResult2.ObjectId.Handle
                            ' The loop goes back to the insertion point prompt; typing Variable
                            ' again lets the user pick another second rebar, replacing the stored
                            ' handle.
                            daFareEnum = daFare.startPoint
                        ElseIf Status = PromptStatus.None Then
                            Exit Sub
                        ElseIf Status = PromptStatus.Cancel Then
                            Exit Sub
                        Else
                            GoTo ExitCommand
                        End If
                    Case daFare.endPoint
                        ' punto per determinare l'angolo
                        Dim pointResult2 As PromptPointResult = EditorAutoRebar.GetRotation(insertionPoint_ucs)

                        Dim endPoint As Point3d
                        Status = pointResult2.Status
                        If Status = PromptStatus.OK Then
                            endPoint = Utility.ToGlobal(pointResult2.Value, doc)
                            '' memorizza dati per disegnare
                            Dim grouping As New GroupingData
                            Dim newMark As Mark
                            ' controllo se ho il secondo punto, nel caso non lo passo
                            If haSecondaBarra Then
                                ' The free mark number is fetched only here, after every answer is
                                ' in, just before the mark is drawn.
                                newMark = New Mark(doc.Database, Mark.GetFreeMarkNumber(doc, Options.Current.Mark.StartingMark), grouping, lastRebarHandle, secondRebarHandle,
                                               "", insertionPoint, endPoint, Options.Current.Scale, isOverruling)
                            Else
                                newMark = New Mark(doc.Database, Mark.GetFreeMarkNumber(doc, Options.Current.Mark.StartingMark), grouping, lastRebarHandle,
                                               "", insertionPoint, endPoint, Options.Current.Scale, isOverruling)

                            End If
                            newMark.DrawMe()
                            ' Ending the loop here leads straight to ExitCommand once the mark is
                            ' drawn.
                            keepAsking = False
                        ElseIf Status = PromptStatus.None Then
                            Return
                        ElseIf Status = PromptStatus.Cancel Then
                            Exit Sub
                        Else
                            GoTo ExitCommand
                        End If
                End Select
            End While
        End If
' Reached after the mark is drawn and on unexpected prompt statuses; nothing is done after it.
ExitCommand: ' esce

    End Sub

End Class
