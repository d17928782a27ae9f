' Wraps the active document's editor prompts for drawing and editing reinforcement: each method
' builds its prompt options, calls GetPoint, GetDouble, GetInteger, GetKeywords, GetEntity or
' GetSelection, and returns the raw result so the caller reads Status (OK, None, Keyword, Cancel)
' and drives its own command loop. Length and count prompts share the Last store as memory: the
' default is read in millimetres, shown in the configured unit, and the answer is converted back
' and stored only on OK. Entity pickers repeat until the picked object carries the required xdata,
' checked in a short read-only transaction, or the user leaves the prompt. Point prompts take the
' previous point as base point, so a caller chaining them gets a rubber band from the last vertex.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Partial Public Class EditorAutoRebar


    ''' <summary>
    ''' Integer literals typed as PromptStatus, so they can be compared with a result's Status or
    ''' returned without a cast; the prompts below themselves test against PromptStatus.OK.
    ''' </summary>
    Public Const OK As PromptStatus = 5100
    Public Const ESC As PromptStatus = -5002
    Public Const INVIO As PromptStatus = 5000
    Public Const KEY As PromptStatus = -5005
#Region "Rebar"
    ''' <summary>
    ''' Prompts the diameter to the user 
    ''' </summary>
    ''' <remarks>Updates the settings</remarks>
    Public Shared Function GetDiameter_rebarUnit(ByVal rebarType As Utility.RebarType) As PromptDoubleResult
        ' Picks the last diameter used for this kind of bar as the default, so each type keeps its
        ' own memory; a type outside the four cases leaves the default at 0 before delegating to
        ' the overload below, which also updates Last.
        Dim defaultValue_mm As Double
        Select Case rebarType
            Case Utility.RebarType.Rebar
                defaultValue_mm = Last.RebarDiameter_mm
            Case Utility.RebarType.Stirrup
                defaultValue_mm = Last.StirrupDiameter_mm
            Case Utility.RebarType.Crosstie
                defaultValue_mm = Last.CrosstieDiameter_mm
            Case Utility.RebarType.Chair
                defaultValue_mm = Last.ChairDiameter_mm
        End Select
        Return GetDiameter_rebarUnit(rebarType, defaultValue_mm)
    End Function

    ''' <summary>
    ''' Shows the default in the rebar diameter unit and converts the answer back, so Last holds
    ''' millimetres while the user works in their own unit: with that unit set to centimetres, a
    ''' stored 12 mm is offered as 1.2 and an entry of 1.6 is saved as 16 mm. The returned result
    ''' keeps the value in the display unit, not in millimetres.
    ''' </summary>
    Public Shared Function GetDiameter_rebarUnit(ByVal rebarType As Utility.RebarType, ByVal defaultValue_mm As Double) As PromptDoubleResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim rdo As New PromptDoubleOptions(vbCr & "Specify diameter (" & Options.Current.Units.RebarDiameterUnit.ToString & ")")
        ' Zero and negative diameters are refused by the editor itself, which re-asks instead of
        ' handing them to the caller.
        rdo.AllowZero = False
        rdo.AllowNegative = False
        rdo.DefaultValue = Units.Convert(defaultValue_mm, UnitsValue.Millimeters, Options.Current.Units.RebarDiameterUnit)
        ' With UseDefaultValue, pressing Enter returns Status OK with the default as Value rather
        ' than None, so accepting the default also rewrites Last with the same value.
        rdo.UseDefaultValue = True

        Dim res As PromptDoubleResult = ed.GetDouble(rdo)
        ' Last is touched only on OK; cancel or any other status leaves the stored defaults
        ' unchanged.
        If res.Status = PromptStatus.OK Then
            Dim valueMM As Double = Units.Convert(res.Value, Options.Current.Units.RebarDiameterUnit, UnitsValue.Millimeters)
            Select Case rebarType
                Case Utility.RebarType.Rebar
                    Last.RebarDiameter_mm = valueMM
                Case Utility.RebarType.Stirrup
                    Last.StirrupDiameter_mm = valueMM
                Case Utility.RebarType.Crosstie
                    Last.CrosstieDiameter_mm = valueMM
                Case Utility.RebarType.Chair
                    Last.ChairDiameter_mm = valueMM
            End Select
        End If
        Return res
    End Function

    ''' <summary>
    ''' First vertex of a bar; AllowNone lets the user press Enter, which comes back as Status None
    ''' instead of a point, so the caller can stop.
    ''' </summary>
    Public Shared Function GetVertice1() As PromptPointResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim po As New PromptPointOptions(vbCrLf & "Specify start point")
        po.AllowNone = True
        Return ed.GetPoint(po)
    End Function

    ''' <summary>
    ''' Second vertex, rubber-banded from basePoint; unlike GetVerticeSuccessivo it offers only Arc,
    ''' so Undo, Bending and Hook are not accepted here. A typed keyword returns Status Keyword with
    ''' the word in StringResult.
    ''' </summary>
    Public Shared Function GetVertice2(ByVal basePoint As Point3d) As PromptPointResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim po2 As New PromptPointOptions(vbCrLf & "Specify next point or")
        po2.Keywords.Add("Arc")
        po2.UseBasePoint = True
        po2.BasePoint = basePoint
        po2.AllowNone = True
        Return ed.GetPoint(po2)
    End Function

    ''' <summary>
    ''' Calandratura 2 di 3
    ''' </summary>
    Public Shared Function GetCalandratura2di3(ByVal basePoint As Point3d) As PromptPointResult
        ' Second of three arc points, with basePoint as the first and a dashed rubber band from
        ' it; Node is the only keyword, and Enter returns None.
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim calandraturaPo2 As New PromptPointOptions(vbCrLf & "Specify second point on arc or")
        calandraturaPo2.Keywords.Add("Node")
        calandraturaPo2.UseBasePoint = True
        calandraturaPo2.BasePoint = basePoint
        calandraturaPo2.UseDashedLine = True
        calandraturaPo2.AllowNone = True
        Return ed.GetPoint(calandraturaPo2)
    End Function

    ''' <summary>
    ''' Calandratura 3 di 3
    ''' </summary>
    Public Shared Function GetCalandratura3di3(ByVal basePoint As Point3d) As PromptPointResult
        ' Closing point of the arc; AllowNone is False here, so Enter cannot end the prompt and
        ' the user must give a point, Node or Undo, or cancel.
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim calandraturaPo3 As New PromptPointOptions(vbCrLf & "Specify end point on arc or")
        calandraturaPo3.Keywords.Add("Node")
        calandraturaPo3.Keywords.Add("Undo")
        calandraturaPo3.UseBasePoint = True
        calandraturaPo3.BasePoint = basePoint
        calandraturaPo3.UseDashedLine = True
        calandraturaPo3.AllowNone = False
        Return ed.GetPoint(calandraturaPo3)
    End Function

    ''' <summary>
    ''' Prompt for each vertex after the second, offering all four keywords; the rubber band starts
    ''' at basePoint, so the caller passes the last vertex placed. Enter returns None.
    ''' </summary>
    Public Shared Function GetVerticeSuccessivo(ByVal basePoint As Point3d) As PromptPointResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim po As New PromptPointOptions(vbCrLf & "Specify next point or")
        po.Keywords.Add("Arc")
        po.Keywords.Add("Bending")
        po.Keywords.Add("Hook")
        po.Keywords.Add("Undo")
        po.UseBasePoint = True
        po.BasePoint = basePoint
        po.AllowNone = True
        Return ed.GetPoint(po)
    End Function

    ''' <summary>
    ''' Prompts the user for the calandratura to add
    ''' </summary>
    Public Shared Function GetCalandratura(ByVal basePoint As Point3d) As PromptPointResult
        ' Arc end point prompt that, unlike GetCalandratura3di3, allows Enter and offers Bending
        ' and Hook alongside Node and Undo, with the rubber band dashed from basePoint.
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim po As New PromptPointOptions(vbCrLf & "Specify end point on arc or")
        po.Keywords.Add("Node")
        po.Keywords.Add("Bending")
        po.Keywords.Add("Hook")
        po.Keywords.Add("Undo")
        po.UseBasePoint = True
        po.BasePoint = basePoint
        po.AllowNone = True
        po.UseDashedLine = True

        Return ed.GetPoint(po)
    End Function

    ''' <summary>
    ''' Bending angle with no base point; of the options set here only AllowZero limits the number,
    ''' so zero is refused while the range written in the message is not applied by this prompt.
    ''' AllowNone False keeps Enter from returning None.
    ''' </summary>
    Public Shared Function GetPiega() As PromptDoubleResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim piegaPrompt As New PromptDoubleOptions(vbCrLf & "Specify bending angle (-360° < angle < +360°) or")
        piegaPrompt.AllowZero = False
        piegaPrompt.Keywords.Add("Node")
        piegaPrompt.Keywords.Add("Arc")
        piegaPrompt.Keywords.Add("Hook")
        piegaPrompt.Keywords.Add("Undo")
        piegaPrompt.AllowNone = False

        Return ed.GetDouble(piegaPrompt)
    End Function

    ''' <summary>
    ''' keyword entry right, left or undo
    ''' </summary>
    Public Shared Function GetGancio() As PromptResult
        ' Keyword-only prompt: GetKeywords accepts just the three listed words and returns the
        ' chosen one in StringResult, and AllowNone False keeps Enter from ending it without a
        ' choice.
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim gancioPrompt As New PromptKeywordOptions(vbCrLf & "Specify hook side")
        gancioPrompt.Keywords.Add("Right")
        gancioPrompt.Keywords.Add("Left")
        gancioPrompt.Keywords.Add("Undo")
        gancioPrompt.AllowNone = False

        Return ed.GetKeywords(gancioPrompt)
    End Function

    ''' <summary>
    ''' Prompts for an entity whose
    ''' xdata area contains the regappname AReb.Rebar
    ''' </summary>
    Public Shared Function GetRebar() As PromptEntityResult
        ' Loops until the user picks a polyline carrying rebar xdata or leaves the prompt; any
        ' status other than OK is returned at once, so cancelling always ends the loop.
        Dim perOptions As PromptEntityOptions
        Dim acCurDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acCurDoc.Editor
        perOptions = New PromptEntityOptions(vbLf & "Select rebar:")
        perOptions.SetRejectMessage(vbLf & "Select rebar:")
        ' Exact-match filter: only Polyline itself is selectable, and other classes get the reject
        ' message from the editor before this code sees them.
        perOptions.AddAllowedClass(GetType(Polyline), True)
        perOptions.AllowNone = False
        perOptions.AllowObjectOnLockedLayer = False

        While True
            Dim per As PromptEntityResult = ed.GetEntity(perOptions)
            If per.Status = PromptStatus.OK Then
                ' ObjectId.GetObject needs an open top transaction; it is disposed without Commit,
                ' which loses nothing since the polyline is only read, and returning from inside
                ' Using still disposes it.
                Using acTrans As Transaction = acCurDoc.TransactionManager.StartTransaction
                    Dim acPline As Polyline = per.ObjectId.GetObject(OpenMode.ForRead)
                    ' A polyline without rebar xdata is ignored with no message, and the prompt
                    ' repeats.
                    If XdataRebar.ContainsRebarXData(acPline) Then
                        Return per
                    End If
                End Using
            Else
                Return per
            End If
        End While
    End Function

    ''' <summary>
    ''' Same selection loop as GetRebar, differing only in its message, for picking a second rebar.
    ''' </summary>
    Public Shared Function Get2ndRebar() As PromptEntityResult
        Dim perOptions As PromptEntityOptions
        Dim acCurDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acCurDoc.Editor
        perOptions = New PromptEntityOptions(vbLf & "Select second Rebar for variable Mark:")
        perOptions.SetRejectMessage(vbLf & "Select second Rebar for variable Mark:")
        perOptions.AddAllowedClass(GetType(Polyline), True)
        perOptions.AllowNone = False
        perOptions.AllowObjectOnLockedLayer = False

        While True
            Dim per As PromptEntityResult = ed.GetEntity(perOptions)
            If per.Status = PromptStatus.OK Then
                Using acTrans As Transaction = acCurDoc.TransactionManager.StartTransaction
                    Dim acPline As Polyline = per.ObjectId.GetObject(OpenMode.ForRead)
                    If XdataRebar.ContainsRebarXData(acPline) Then
                        Return per
                    End If
                End Using
            Else
                Return per
            End If
        End While
    End Function

    ''' <summary>
    ''' Prompts the user for a vertice to add
    ''' </summary>
    Public Shared Function GetVerticeAggiunto(ByVal basePoint As Point3d) As PromptPointResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim po As New PromptPointOptions(vbCrLf & "Specify node to add")
        po.UseBasePoint = True
        po.BasePoint = basePoint
        po.AllowNone = True
        Return ed.GetPoint(po)
    End Function

    ''' <summary>
    ''' Prompts the user for a Rebar, a Mark or a Call
    ''' </summary>
    Public Shared Function GetAutoRebarObject() As AREntityResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        ' Accepts lines and polylines and sorts them by their xdata; unlike the other pickers it
        ' leaves AllowNone and AllowObjectOnLockedLayer at their editor defaults.
        Dim perOptions As New PromptEntityOptions(vbLf & "Select AutoRebar entity")
        perOptions.SetRejectMessage(vbLf & "Object selected is not an AutoRebar entity.")
        perOptions.AddAllowedClass(GetType(Polyline), True)
        perOptions.AddAllowedClass(GetType(Line), True)
        ' One result object is reused across retries; RegAppName is assigned only just before a
        ' successful return, so when the user leaves the prompt it comes back without RegAppName
        ' set by this call.
        Dim arEntRes As New AREntityResult

        While True
            arEntRes.PromptEntityResult = ed.GetEntity(perOptions)
            If arEntRes.PromptEntityResult.Status = PromptStatus.OK Then
                Using acTrans As Transaction = ed.Document.Database.TransactionManager.StartTransaction()
                    Dim ent As Entity = acTrans.GetObject(arEntRes.PromptEntityResult.ObjectId, OpenMode.ForRead)
                    ' Checks run in this order, so a line holding both mark and call xdata is
                    ' reported as a mark; RegAppName tells the caller which kind was picked.
                    If TypeOf ent Is Polyline AndAlso XdataRebar.ContainsRebarXData(ent) Then
                        arEntRes.RegAppName = XdataAutoRebar.XdataAppNameRebar
                        Return arEntRes
                    ElseIf TypeOf ent Is Line AndAlso XdataMark.ContainsMarkXData(ent) Then
                        arEntRes.RegAppName = XdataAutoRebar.XdataAppNameMark
                        Return arEntRes
                    ElseIf TypeOf ent Is Line AndAlso XdataCall.ContainsCallXData(ent) Then
                        arEntRes.RegAppName = XdataAutoRebar.XdataAppNameCall
                        Return arEntRes
                    End If
                    ' Reached only when no check matched; the commit closes the read-only
                    ' transaction before the message and the next prompt.
                    acTrans.Commit()
                End Using
                ' An allowed class without AutoRebar xdata gets an explicit message here, then the
                ' loop prompts again.
                ed.WriteMessage(vbLf & "Object selected is not an AutoRebar entity.")
            Else
                Return arEntRes
            End If
        End While
    End Function

#End Region 'Rebar

#Region "Concrete"
    ''' <summary>
    ''' Cover is shown in the rebar diameter unit and makes the same millimetre round trip through
    ''' Last as the diameter prompt, but AllowZero is True, so a zero cover is accepted and stored.
    ''' </summary>
    Public Shared Function GetConcreteCover_rebarUnits() As PromptDoubleResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim cover As New PromptDoubleOptions(vbCr & "Specify concrete cover (" & Options.Current.Units.RebarDiameterUnit.ToString & ")")
        cover.AllowZero = True
        cover.AllowNegative = False
        cover.DefaultValue = Units.Convert(Last.ConcreteCover_mm, UnitsValue.Millimeters, Options.Current.Units.RebarDiameterUnit)
        cover.UseDefaultValue = True

        Dim res As PromptDoubleResult = ed.GetDouble(cover)
        If res.Status = PromptStatus.OK Then
            Last.ConcreteCover_mm = Units.Convert(res.Value, Options.Current.Units.RebarDiameterUnit, UnitsValue.Millimeters)
        End If
        Return res
    End Function

    ''' <summary>
    ''' First corner of the concrete outline; Enter returns None.
    ''' </summary>
    Public Shared Function GetConcreteCorner1() As PromptPointResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim pto As New PromptPointOptions(vbCrLf & "Specify concrete corner")
        pto.AllowNone = True
        Return ed.GetPoint(pto)
    End Function

    ''' <summary>
    ''' Opposite corner, rubber-banded from basePoint, such as the point returned by
    ''' GetConcreteCorner1.
    ''' </summary>
    Public Shared Function GetConcreteCorner2(ByVal basePoint As Point3d) As PromptPointResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim pto2 As New PromptPointOptions(vbCrLf & "Specify opposite corner")
        pto2.UseBasePoint = True
        pto2.BasePoint = basePoint
        pto2.AllowNone = True
        Return ed.GetPoint(pto2)
    End Function
#End Region 'Concrete

    ''' <summary>
    ''' An index of 1 reads and writes HookedDiameter1_mm; every other index, not just 2, uses
    ''' HookedDiameter2_mm, while the message shows the index as given.
    ''' </summary>
    Public Shared Function GetHookedDiameter_RebarUnit(ByVal index As Byte) As PromptDoubleResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim rdo As New PromptDoubleOptions(vbCr & "Specify hooked diameter " & index.ToString & " (" & Options.Current.Units.RebarDiameterUnit.ToString & ")")
        rdo.AllowZero = False
        rdo.AllowNegative = False
        Dim defaultValue_mm As Double
        If index = 1 Then
            defaultValue_mm = Last.HookedDiameter1_mm
        Else
            defaultValue_mm = Last.HookedDiameter2_mm
        End If
        rdo.DefaultValue = Units.Convert(defaultValue_mm, UnitsValue.Millimeters, Options.Current.Units.RebarDiameterUnit)
        rdo.UseDefaultValue = True

        ' As with the other length prompts, the value is returned in the display unit and stored
        ' in millimetres only on OK.
        Dim res As PromptDoubleResult = ed.GetDouble(rdo)
        If res.Status = PromptStatus.OK Then
            If index = 1 Then
                Last.HookedDiameter1_mm = Units.Convert(res.Value, Options.Current.Units.RebarDiameterUnit, UnitsValue.Millimeters)
            Else
                Last.HookedDiameter2_mm = Units.Convert(res.Value, Options.Current.Units.RebarDiameterUnit, UnitsValue.Millimeters)
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Center of the first hooked bar, with no base point; Enter returns None.
    ''' </summary>
    Public Shared Function GetHookedBarCenter1() As PromptPointResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim centerprompt As New PromptPointOptions(vbCrLf & "Specify center of hooked bar 1")
        centerprompt.AllowNone = True
        Return ed.getpoint(centerprompt)
    End Function

    ''' <summary>
    ''' Second center, rubber-banded from basepoint, such as the first center.
    ''' </summary>
    Public Shared Function GetHookedBarCenter2(ByVal basepoint As Point3d) As PromptPointResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim centerprompt As New PromptPointOptions(vbCrLf & "Specify center of hooked bar 2")
        centerprompt.UseBasePoint = True
        centerprompt.BasePoint = basepoint
        centerprompt.AllowNone = True
        Return ed.getpoint(centerprompt)
    End Function


    ''' <summary>
    ''' One prompt for all three chair sizes: the Select picks both the message and the Last slot,
    ''' and a value outside the three cases leaves an empty message and a 0 default. Unlike the
    ''' diameter prompts it uses ModelUnit, so a feet length stored as 200 mm shows as 0.2 when
    ''' ModelUnit is metres.
    ''' </summary>
    Public Shared Function GetChairDimension_ud(ByVal wichDimension As Chair.WhichDimension) As PromptDoubleResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim rdo As PromptDoubleOptions

        Dim message As String = ""
        Select Case wichDimension
            Case Chair.WhichDimension.FeetLength
                message = "Specify feet length ("
            Case Chair.WhichDimension.BodyHeigth
                message = "Specify body heigth ("
            Case Chair.WhichDimension.BodyWidth
                message = "Specify body width ("
        End Select
        rdo = New PromptDoubleOptions(vbCr & message & Options.Current.Units.ModelUnit.ToString & ")")
        rdo.AllowZero = False
        rdo.AllowNegative = False

        Dim defaultValue_mm As Double
        Select Case wichDimension
            Case Chair.WhichDimension.FeetLength
                defaultValue_mm = Last.ChairFeetLength_mm
            Case Chair.WhichDimension.BodyHeigth
                defaultValue_mm = Last.ChairBodyHeigth_mm
            Case Chair.WhichDimension.BodyWidth
                defaultValue_mm = Last.ChairBodyWidth_mm
        End Select
        rdo.DefaultValue = Units.Convert(defaultValue_mm, UnitsValue.Millimeters, Options.Current.Units.ModelUnit)
        rdo.UseDefaultValue = True

        Dim res As PromptDoubleResult = ed.GetDouble(rdo)
        ' The answer is converted from ModelUnit back to millimetres and written only to the slot
        ' chosen by wichDimension.
        If res.Status = PromptStatus.OK Then
            Dim valueMM As Double = Units.Convert(res.Value, Options.Current.Units.ModelUnit, UnitsValue.Millimeters)
            Select Case wichDimension
                Case Chair.WhichDimension.FeetLength
                    Last.ChairFeetLength_mm = valueMM
                Case Chair.WhichDimension.BodyHeigth
                    Last.ChairBodyHeigth_mm = valueMM
                Case Chair.WhichDimension.BodyWidth
                    Last.ChairBodyWidth_mm = valueMM
            End Select
        End If
        Return res
    End Function

#Region "Points"
    ''' <summary>
    ''' The Variable keyword is added only when variableOption is True, and the trailing "or"
    ''' appears only then, since the editor appends the keyword list after the message. Enter
    ''' returns None.
    ''' </summary>
    Public Shared Function GetInsertionPoint(ByVal variableOption As Boolean) As PromptPointResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim options As PromptPointOptions
        Dim message As String = ""
        If variableOption Then
            message = "Specify insertion point or"
        Else
            message = "Specify insertion point"
        End If
        options = New PromptPointOptions(vbCrLf & message)
        If variableOption Then
            options.Keywords.Add("Variable")
        End If
        options.AllowNone = True
        Return ed.GetPoint(options)
    End Function

    ''' <summary>
    ''' Returns a point, not an angle: the point is rubber-banded from basePoint, and any rotation
    ''' has to be worked out from the two points by the caller.
    ''' </summary>
    Public Shared Function GetRotation(ByVal basePoint As Point3d) As PromptPointResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim options As PromptPointOptions
        options = New PromptPointOptions(vbCrLf & "Specify rotation")
        options.UseBasePoint = True
        options.BasePoint = basePoint
        options.AllowNone = True
        Return ed.GetPoint(options)
    End Function

    ''' <summary>
    ''' End point rubber-banded from basePoint; Enter returns None.
    ''' </summary>
    Public Shared Function GetEndPoint(ByVal basePoint As Point3d) As PromptPointResult
        Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
        Dim options As PromptPointOptions
        options = New PromptPointOptions(vbCrLf & "Specify end point")
        options.UseBasePoint = True
        options.BasePoint = basePoint
        options.AllowNone = True
        Return ed.GetPoint(options)
    End Function


#End Region 'Points

    ''' <summary>
    ''' The type name must be the DXF name of the entity class: lines are LINE, and the Polyline
    ''' class used for rebars is LWPOLYLINE, each paired with its registered application name.
    ''' </summary>
    Public Shared Function SelectAllMarks(ByVal doc As Document) As PromptSelectionResult
        Return SelectAllAutorebarEntities(doc, "LINE", XdataAutoRebar.XdataAppNameMark)
    End Function

    ''' <summary>
    ''' Same pairing as SelectAllMarks, for polylines holding rebar xdata.
    ''' </summary>
    Public Shared Function SelectAllRebars(ByVal doc As Document) As PromptSelectionResult
        Return SelectAllAutorebarEntities(doc, "LWPOLYLINE", XdataAutoRebar.XdataAppNameRebar)
    End Function

#Region "Utilities"


    ''' <summary>
    ''' Accepts only rotated, aligned and arc dimensions, each matched exactly, and returns the
    ''' first pick with no xdata check or retry loop.
    ''' </summary>
    Public Shared Function GetDimension() As PromptEntityResult
        Dim acCurDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acCurDoc.Editor
        Dim perOptions As PromptEntityOptions
        perOptions = New PromptEntityOptions(vbLf & "Select dimension:")
        perOptions.SetRejectMessage(vbLf & "Select dimension:")
        perOptions.AddAllowedClass(GetType(RotatedDimension), True)
        perOptions.AddAllowedClass(GetType(AlignedDimension), True)
        perOptions.AddAllowedClass(GetType(ArcDimension), True)
        perOptions.AllowNone = False
        perOptions.AllowObjectOnLockedLayer = False

        Return ed.GetEntity(perOptions)
    End Function

    ''' <summary>
    ''' Same loop as GetRebar but for lines carrying mark xdata; lines without it are skipped
    ''' silently and the prompt repeats.
    ''' </summary>
    Public Shared Function GetMark() As PromptEntityResult
        Dim acCurDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acCurDoc.Editor
        Dim perOptions As PromptEntityOptions
        perOptions = New PromptEntityOptions(vbLf & "Select mark:")
        perOptions.SetRejectMessage(vbLf & "Select mark:")
        perOptions.AddAllowedClass(GetType(Line), True)
        perOptions.AllowNone = False
        perOptions.AllowObjectOnLockedLayer = False

        While True
            Dim per As PromptEntityResult = ed.GetEntity(perOptions)
            If per.Status = PromptStatus.OK Then
                Using acTrans As Transaction = acCurDoc.TransactionManager.StartTransaction
                    Dim acLIne As Line = per.ObjectId.GetObject(OpenMode.ForRead)
                    If XdataMark.ContainsMarkXData(acLIne) Then
                        Return per
                    End If
                End Using
            Else
                Return per
            End If
        End While
    End Function

    ''' <summary>
    ''' Inverse of GetRebar: a polyline is returned only when it has no rebar xdata, so an existing
    ''' rebar cannot be picked here and the prompt repeats.
    ''' </summary>
    Public Shared Function GetCleanPolyline() As PromptEntityResult
        Dim acCurDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acCurDoc.Editor
        Dim perOptions As PromptEntityOptions
        perOptions = New PromptEntityOptions(vbLf & "Select polyline:")
        perOptions.SetRejectMessage(vbLf & "Select polyline:")
        perOptions.AddAllowedClass(GetType(Polyline), True)
        perOptions.AllowNone = False
        perOptions.AllowObjectOnLockedLayer = False

        While True
            Dim per As PromptEntityResult = ed.GetEntity(perOptions)
            If per.Status = PromptStatus.OK Then
                Using acTrans As Transaction = acCurDoc.TransactionManager.StartTransaction
                    Dim acPline As Polyline = per.ObjectId.GetObject(OpenMode.ForRead)
                    If Not XdataRebar.ContainsRebarXData(acPline) Then
                        Return per
                    End If
                End Using
            Else
                Return per
            End If
        End While
    End Function

    ''' <summary>
    ''' Multi-object selection that applies the filter built by AutoRebarSelectionFilter, so the
    ''' editor limits what enters the set.
    ''' </summary>
    Public Shared Function SelectAutoRebarEntities(ByVal doc As Document) As PromptSelectionResult
        Dim pso As New PromptSelectionOptions
        pso.MessageForAdding = "Select AutoRebar objects"
        Return doc.Editor.GetSelection(pso, AutoRebarSelectionFilter())
    End Function

    ''' <summary>
    ''' Prompts for a new scale 
    ''' </summary>
    Public Shared Function GetScale(ByVal doc As Document) As PromptDoubleResult
        ' Default is the current scale from Options; unlike the length prompts the answer is only
        ' returned, and nothing here stores it.
        Dim pdo As New PromptDoubleOptions("New scale")
        pdo.AllowNegative = False
        pdo.AllowZero = False
        pdo.DefaultValue = Options.Current.Scale
        pdo.UseDefaultValue = True
        Return doc.Editor.GetDouble(pdo)
    End Function

    ''' <summary>
    ''' Uses the last spacing, in millimetres, as the default for the overload below.
    ''' </summary>
    Public Shared Function GetSpacing_mm(ByVal doc As Document) As PromptDoubleResult
        Return GetSpacing_mm(doc, Last.Spacing_mm)
    End Function

    Public Shared Function GetSpacing_mm(ByVal doc As Document, ByVal default_mm As Double) As PromptDoubleResult
        ' The default is converted to SpacingUnit and rounded to SpacingDigits, so accepting it
        ' with Enter writes the rounded value back: 152.7 mm shown in centimetres with one digit
        ' becomes 15.3 and is stored as 153 mm.
        Dim pdo As New PromptDoubleOptions("Spacing (" & Options.Current.Units.SpacingUnit.ToString & ")")
        pdo.AllowNegative = False
        pdo.AllowZero = False
        pdo.DefaultValue = Math.Round(Units.Convert(default_mm, UnitsValue.Millimeters, Options.Current.Units.SpacingUnit), Options.Current.Digits.SpacingDigits)
        pdo.UseDefaultValue = True
        ' The Number of bars keyword returns Status Keyword, letting a caller switch to
        ' GetNumberOfBars, which offers Spacing in return.
        pdo.Keywords.Add("Number of bars")
        Dim per As PromptDoubleResult = doc.Editor.GetDouble(pdo)

        If per.Status = PromptStatus.OK Then
            ' The result's Value stays in SpacingUnit despite the method's name; only
            ' Last.Spacing_mm receives millimetres.
            Dim valueMM As Double = Units.Convert(per.Value, Options.Current.Units.SpacingUnit, UnitsValue.Millimeters)
            Last.Spacing_mm = valueMM
        End If
        Return per

    End Function

    Public Shared Function GetNumberOfBars(ByVal doc As Document) As PromptIntegerResult
        Return GetNumberOfBars(doc, Last.NumberOfBars)
    End Function

    ''' <summary>
    ''' Count prompt with no unit conversion; zero and negative counts are refused, and an OK
    ''' answer, including an accepted default, becomes the next default through Last.NumberOfBars.
    ''' </summary>
    Public Shared Function GetNumberOfBars(ByVal doc As Document, ByVal defaultValue As Integer) As PromptIntegerResult
        Dim pio As New PromptIntegerOptions("Number of bars")
        pio.AllowNegative = False
        pio.AllowZero = False
        pio.DefaultValue = defaultValue
        pio.UseDefaultValue = True
        pio.Keywords.Add("Spacing")
        Dim per As PromptIntegerResult = doc.Editor.GetInteger(pio)

        If per.Status = PromptStatus.OK Then
            Last.NumberOfBars = per.Value
        End If
        Return per
    End Function

#End Region 'Utilities

End Class
