Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Places a callout for one mark at a picked point, with a direction given by a second point.
''' </summary>
Public Class CommandCall

    Public Shared Sub Run()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        ' The overruling flag is read once at the start and passed to DrawMe.
        Dim isOverruling As Boolean = Options.Current.Rebar.IsOverruling
        'Check for valid layers, create new ones if necessary
        AutoRebarLayers.ControllaTutti(doc.Database)

        ' se l'utente ha preventivamente selezionato una mark, allora do direttamente all'utente la possibbilita' di inserire la call
        Dim markSelectedBefore As Boolean = False
        ' A preselection is used only when it is exactly one Line carrying mark xdata.
        ' Anything else leads to a prompt.
        Dim psr As PromptSelectionResult = doc.Editor.SelectImplied
        Dim mymarkid As ObjectId
        If (psr.Status = PromptStatus.OK AndAlso psr.Value.Count = 1) Then
            Using tr As Transaction = doc.TransactionManager.StartTransaction
                Dim obj As Entity = psr.Value(0).ObjectId.GetObject(OpenMode.ForRead)
                If TypeOf obj Is Line Then
                    Dim myline As Line = obj
                    If XdataMark.ContainsMarkXData(myline) Then
                        markSelectedBefore = True
                        mymarkid = myline.Id
                    End If
                End If
                tr.Commit()
            End Using
        End If

        ' selezione della mark, se prima di lanciare il comando non e' stata già preventivamente selezionata
        If Not markSelectedBefore Then
            Dim markpresult As PromptEntityResult = EditorAutoRebar.GetMark
            If Not markpresult.Status = PromptStatus.OK Then Exit Sub
            markSelectedBefore = True
            mymarkid = markpresult.ObjectId
        End If

        ' Get insertion point
        Dim inspointresult As PromptPointResult = EditorAutoRebar.GetInsertionPoint(False)
        Select Case inspointresult.Status
            Case PromptStatus.OK
                ' ok, nothing to do
            Case PromptStatus.None
                Exit Sub
            Case PromptStatus.Cancel
                Exit Sub
            Case Else
                Exit Sub
        End Select
        ' The UCS point is kept for the rotation prompt. Its WCS copy goes to MarkCall.
        Dim insertionpoint As Point3d = inspointresult.Value
        Dim globalinsertionpoint As Point3d = Utility.ToGlobal(insertionpoint, doc)

        ' Get rotation 
        Dim rotationresult As PromptPointResult = EditorAutoRebar.GetRotation(insertionpoint)
        Select Case rotationresult.Status
            Case PromptStatus.OK
                ' ok, nothing to do
            Case PromptStatus.None
                Exit Sub
            Case PromptStatus.Cancel
                Exit Sub
            Case Else
                Exit Sub
        End Select
        ' The rotation is passed as a WCS point, not as an angle.
        Dim myrotation As Point3d = Utility.ToGlobal(rotationresult.Value, doc)

        ' Create an instance of MarkCall with the required info
        Dim mycall As New MarkCall(doc.Database, globalinsertionpoint, myrotation, mymarkid.Handle, Options.Current.Scale)
        mycall.DrawMe(doc.Database, isOverruling)
    End Sub
End Class
