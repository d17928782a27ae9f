Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Draws the bar bending schedule for every mark in the drawing inside the block
''' "AutoRebar_BBS".
''' </summary>
Public Class CommandBBS


    Public Shared Sub Run()
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        'Check for valid layers, create new ones if necessary
        AutoRebarLayers.ControllaTutti(db)

        ' All schedule runs share this one block name, so there is one block definition per
        ' drawing.
        Dim blockname As String = Constants.BBS_BTR_Name

        ' The definition must exist before the reference check and ClearBTR below.
        Utility.AddBTR(db, blockname)
        ' The insertion point is asked only on the first run. Later runs keep the existing
        ' reference and rebuild its contents.
        If Not ContainsBlockReferences(db, blockname) Then
            Dim myinspoint As PromptPointResult = EditorAutoRebar.GetInsertionPoint(False)
            If Not myinspoint.Status = PromptStatus.OK Then Exit Sub
            ' The picked point is in UCS and is converted to WCS. The rotation follows the
            ' current UCS angle.
            Dim myinsertionpoint As Point3d = Utility.ToGlobal(myinspoint.Value, doc)
            Dim rotation As Double = UcsAngle(doc)
            InsertBlock(db, CurrentSpaceName(db), myinsertionpoint, rotation, blockname, 1, 1, 1)
        End If
        ' Empties the definition so the new table replaces the old one in every reference.
        ClearBTR(db, blockname)

        Dim bbsinputs As List(Of BBSInput) = GetBBSInputs(doc)

        ' Check for duplicates in BBSInputs list. 
        ' BBS is not possible if there are duplicates because they leads to an inconsistent insertion of bars in the table
        Dim duplicates As List(Of Integer) = GetDuplicates(bbsinputs)
        If duplicates.Count > 0 Then
            Dim message As String = "The drawing contains the following duplicate Bar Mark numbers:" & ControlChars.NewLine
            For Each item In duplicates
                message = message & item.ToString & "; "
            Next
            message = message & ControlChars.NewLine & "please resolve the conflict to create the BBS."
            MsgBox(message, MsgBoxStyle.OkOnly, Nothing)
            bbsinputs.Clear()
        End If
        Dim mybbs As BBS
        ' Drawme: if bbsinputs has no items no table is drawn but only the black mark block
        mybbs = New BBS(db, bbsinputs, New Point3d(0, 0, 0), 0)
        mybbs.DrawMe(blockname)

        doc.Editor.Regen()

    End Sub


    '
    '
    ' The following functions retrieve the PromptSelectionResult from user selection and extract the required information out of it, namely the list of bars with marks
    '
    '
    Private Shared Function GetBBSInputs(ByVal doc As Document) As List(Of BBSInput)
        Dim db As Database = doc.Database
        Dim dic As New Dictionary(Of Integer, BBSInput)
        Dim psr As PromptSelectionResult
        psr = EditorAutoRebar.SelectAllMarks(doc)
        If Not psr.Status = PromptStatus.OK Then
            Return GetListFromDictionary(dic)
        End If
        Using tr As Transaction = doc.TransactionManager.StartTransaction
            For Each myObjectId In psr.Value.GetObjectIds
                ' The cast assumes SelectAllMarks returns only Line entities that carry mark
                ' data.
                Dim currentLine As Line = myObjectId.GetObject(OpenMode.ForRead)
                Dim currentMark As Mark = Mark.GetMark(db, currentLine)
                AddToDictionary(dic, currentMark, db)
            Next
            tr.Commit()
        End Using
        Return GetListFromDictionary(dic)
    End Function

    ''' <summary>
    ''' Each repeat adds another entry to the result, e.g. numbers 3, 3, 3, 5 give 3, 3. The
    ''' result is sorted ascending.
    ''' </summary>
    Private Shared Function GetDuplicates(ByVal BBSInputs As List(Of BBSInput)) As List(Of Integer)
        Dim markNumbers As New List(Of Integer)
        Dim result As New List(Of Integer)
        For Each bbsinput In BBSInputs
            If markNumbers.Contains(bbsinput.Mark.MarkNumber) Then
                result.Add(bbsinput.Mark.MarkNumber)
            End If
            markNumbers.Add(bbsinput.Mark.MarkNumber)
        Next
        result.Sort()
        Return result
    End Function


    ' Add bbsinput to dictionary or update values if the bar was already present
    Private Shared Sub AddToDictionary(ByRef myDictionary As Dictionary(Of Integer, BBSInput), ByVal myMark As Mark, ByVal db As Database)
        ' Variable marks reference two rebars, plain marks one.
        If Not myDictionary.ContainsKey(myMark.MarkNumber) Then
            ' Add a totaly new bar and its mark to the dictionary
            Dim myNewBBSInput As BBSInput
            If myMark.IsVariable Then
                Dim myRebar1 As Rebar = Rebar.TryToGetRebarFromHandle(db, myMark.RebarHandle1)
                Dim myRebar2 As Rebar = Rebar.TryToGetRebarFromHandle(db, myMark.RebarHandle2)
                myNewBBSInput = New BBSInput(myRebar1, myRebar2, myMark)
                myDictionary.Add(myMark.MarkNumber, myNewBBSInput)
            Else
                Dim myRebar As Rebar = Rebar.TryToGetRebarFromHandle(db, myMark.RebarHandle1)
                myNewBBSInput = New BBSInput(myRebar, myMark)
                myDictionary.Add(myMark.MarkNumber, myNewBBSInput)
            End If
        Else
            ' if the bar is already present in the dictionary, increment the mark data
            Dim toBeAdded As Mark = myDictionary(myMark.MarkNumber).Mark
            ' Bar counts add up, e.g. marks of 4 and 6 bars give 10.
            toBeAdded.NumberOfBars = toBeAdded.NumberOfBars + myMark.NumberOfBars
            ' Notes are appended only when not already contained as a substring, e.g. "top"
            ' then "bottom" gives "top; bottom". A repeated "top" is not appended again.
            If Not (toBeAdded.Notes).Contains(myMark.Notes) Then
                toBeAdded.Notes = toBeAdded.Notes & "; " & myMark.Notes
            End If
        End If
    End Sub

    ' Ritorna una lista di tipo BBSInput dalle tuple di tipo Dictionary(Of Integer, BBSInput), nella quale la key è il numero della mark e il value l'elemento di tipo BbsInput
    Private Shared Function GetListFromDictionary(ByVal dic As Dictionary(Of Integer, BBSInput)) As List(Of BBSInput)
        ' Items come out in dictionary enumeration order, which is not guaranteed to follow
        ' mark numbers.
        Dim result As New List(Of BBSInput)
        For Each valueBBS In dic.Values
            result.Add(valueBBS)
        Next
        Return result
    End Function


End Class
