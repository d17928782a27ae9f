' Redraws an existing mark at a new place. The mark line comes either from a single preselected
' object or from a pick, then an insertion point and a direction point are asked. The mark's xdata
' is read and a new Mark is built from its number, handles, description and scale, with the new
' points from the prompts. A variable mark is rebuilt with both rebar handles, any other with the
' first only.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Class for the command EMark.
''' </summary>
Public Class CommandEMark
    Public Shared Sub Run()
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument

        'Check for valid layers, create new ones if necessary
        Call AutoRebarLayers.ControllaTutti(doc.Database)

        '' Declare variables
        Dim Status As PromptStatus  'status for all the getters
        Dim isOverruling As Boolean = Options.Current.Rebar.IsOverruling
        Dim emarkID As ObjectId

        Dim selected As Boolean = False  'is there a preselection?
        ' A preselection is used only when it holds exactly one object that is a Line carrying
        ' mark xdata; anything else falls through to the pick prompt below.
        Dim selectionResult As PromptSelectionResult = doc.Editor.SelectImplied
        Status = selectionResult.Status
        If Status = PromptStatus.OK Then
            If selectionResult.Value.Count = 1 Then
                Using trx = doc.TransactionManager.StartTransaction
                    Dim obj As Entity = selectionResult.Value(0).ObjectId.GetObject(OpenMode.ForRead)
                    If TypeOf obj Is Line Then
                        If XdataMark.ContainsMarkXData(obj) Then
                            selected = True
                            emarkID = obj.Id
                        End If
                    End If
                    trx.Commit()
                End Using
            End If
        End If

        If selected = False Then

            'Select or pick eMark object
            Dim markResult1 As PromptEntityResult = EditorAutoRebar.GetMark()
            Status = markResult1.Status
            If Status = PromptStatus.OK Then
                selected = True
                emarkID = markResult1.ObjectId
            Else
                ' Any status other than OK, Cancel included, skips all remaining prompts and ends
                ' the command without drawing.
                GoTo ExitCommand
            End If
        End If
        ' Get eMark insertion point
        Dim pointResult2 As PromptPointResult = EditorAutoRebar.GetInsertionPoint(False)
        Dim startPoint As Point3d
        Dim startPoint_ucs As Point3d
        Status = pointResult2.Status
        If Status = PromptStatus.OK Then
            startPoint = Utility.ToGlobal(pointResult2.Value, doc)
            ' The world point is stored in the new mark; the UCS value is kept as the base point
            ' of the direction prompt.
            startPoint_ucs = pointResult2.Value
        ElseIf Status = PromptStatus.None Then
            Return
        ElseIf Status = PromptStatus.Cancel Then
            Return
        Else
            GoTo ExitCommand
        End If

        ' Get eMark direction
        Dim pointResult3 As PromptPointResult = EditorAutoRebar.GetRotation(startPoint_ucs)
        Dim endPoint As Point3d
        Status = pointResult3.Status
        If Status = PromptStatus.OK Then
            endPoint = Utility.ToGlobal(pointResult3.Value, doc)
        ElseIf Status = PromptStatus.None Then
            Return
        ElseIf Status = PromptStatus.Cancel Then
            Return
        Else
            GoTo ExitCommand
        End If

        ' read eMark
        Dim newMark As Mark
        Dim mk As New XdataMark
        Using trx = doc.TransactionManager.StartTransaction
            ' The line is opened only to copy its xdata into mk, whose values are used after this
            ' transaction has ended.
            Dim ln As Line = emarkID.GetObject(OpenMode.ForRead)
            mk.Read(ln)
        End Using
        ' A new GroupingData is passed rather than anything read from the source line.
        Dim grouping As New GroupingData

        ' IsVariable chooses the constructor: the variable case also passes RebarHandle2, so the
        ' new mark refers to both rebars.
        If mk.IsVariable Then
            newMark = New Mark(doc.Database, mk.MarkNumber, grouping, mk.RebarHandle1, mk.RebarHandle2, mk.Description, startPoint, endPoint, mk.Scale, isOverruling)
        Else
            newMark = New Mark(doc.Database, mk.MarkNumber, grouping, mk.RebarHandle1, mk.Description, startPoint, endPoint, mk.Scale, isOverruling)
        End If
        ' A new mark is drawn; the picked mark line itself is not erased or changed here.
        newMark.DrawMe()

ExitCommand: ' esce

    End Sub

End Class
