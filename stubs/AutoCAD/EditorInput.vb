' Stand-in for AutoCAD: the editor's prompts, answered line by line from the host's input.
Imports System.Globalization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        None = 5000
        OK = 5100
        [Error] = -5001
        Cancel = -5002
        Keyword = -5005
    End Enum

    Public Class KeywordCollection
        Friend ReadOnly Names As New List(Of String)

        Public Sub Add(globalName As String)
            Names.Add(globalName)
        End Sub

        ''' <summary>The keyword named by text or by a leading part of it that no other keyword shares.</summary>
        Friend Function Match(text As String) As String
            Dim exact As String = Names.Find(Function(k) String.Equals(k, text, StringComparison.OrdinalIgnoreCase))
            If exact IsNot Nothing Then Return exact
            Dim starting As List(Of String) = Names.FindAll(Function(k) k.StartsWith(text, StringComparison.OrdinalIgnoreCase))
            Return If(starting.Count = 1, starting(0), Nothing)
        End Function
    End Class

    Public Class PromptOptions
        Friend ReadOnly Message As String

        Public ReadOnly Property Keywords As New KeywordCollection

        Friend Sub New(message As String)
            Me.Message = message
        End Sub

        ''' <summary>AutoCAD's layout: message [K1/K2] &lt;default&gt;:</summary>
        Friend Overridable Function PromptText() As String
            Dim text As String = Message.TrimStart(ControlChars.Cr, ControlChars.Lf)
            If Keywords.Names.Count > 0 Then text &= " [" & String.Join("/", Keywords.Names) & "]"
            Return text.Trim().TrimEnd(":"c) & ": "
        End Function
    End Class

    Public Class PromptPointOptions
        Inherits PromptOptions

        Public Property AllowNone As Boolean
        Public Property BasePoint As Point3d
        Public Property UseBasePoint As Boolean
        Public Property UseDashedLine As Boolean

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptNumericalOptions
        Inherits PromptOptions

        Public Property AllowNone As Boolean
        Public Property AllowZero As Boolean = True
        Public Property AllowNegative As Boolean = True
        Public Property UseDefaultValue As Boolean

        Friend Sub New(message As String)
            MyBase.New(message)
        End Sub

        Friend Overridable ReadOnly Property DefaultText As String
            Get
                Return ""
            End Get
        End Property

        Friend Overrides Function PromptText() As String
            Dim text As String = MyBase.PromptText()
            If Not UseDefaultValue Then Return text
            Return text.Substring(0, text.Length - 2) & " <" & DefaultText & ">: "
        End Function
    End Class

    Public Class PromptDoubleOptions
        Inherits PromptNumericalOptions

        Public Property DefaultValue As Double

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Friend Overrides ReadOnly Property DefaultText As String
            Get
                Return DefaultValue.ToString(CultureInfo.InvariantCulture)
            End Get
        End Property
    End Class

    Public Class PromptIntegerOptions
        Inherits PromptNumericalOptions

        Public Property DefaultValue As Integer

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Friend Overrides ReadOnly Property DefaultText As String
            Get
                Return DefaultValue.ToString(CultureInfo.InvariantCulture)
            End Get
        End Property
    End Class

    Public Class PromptKeywordOptions
        Inherits PromptOptions

        Public Property AllowNone As Boolean

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptEntityOptions
        Inherits PromptOptions

        Friend RejectMessage As String = vbLf & "Invalid selection."
        Friend ReadOnly AllowedClasses As New List(Of KeyValuePair(Of Type, Boolean))

        Public Property AllowNone As Boolean
        Public Property AllowObjectOnLockedLayer As Boolean

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub SetRejectMessage(message As String)
            RejectMessage = message
        End Sub

        ''' <summary>
        ''' Nothing here checks that SetRejectMessage was called first. AutoCAD throws from
        ''' AddAllowedClass when no reject message has been set, so a call order that works against
        ''' this stub can still fail there.
        ''' </summary>
        Public Sub AddAllowedClass(type As Type, exactMatch As Boolean)
            AllowedClasses.Add(New KeyValuePair(Of Type, Boolean)(type, exactMatch))
        End Sub

        ''' <summary>
        ''' AllowObjectOnLockedLayer is never read, so an entity on a locked layer is picked here.
        ''' AutoCAD rejects such an entity unless that property is True.
        ''' </summary>
        Friend Function Allows(obj As DBObject) As Boolean
            If AllowedClasses.Count = 0 Then Return True
            Return AllowedClasses.Exists(Function(c) If(c.Value, obj.GetType() Is c.Key, c.Key.IsInstanceOfType(obj)))
        End Function
    End Class

    Public Class PromptSelectionOptions
        Public Property MessageForAdding As String = "Select objects"
    End Class

    Public Class PromptResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property StringResult As String

        Friend Sub New(status As PromptStatus, stringResult As String)
            Me.Status = status
            Me.StringResult = stringResult
        End Sub
    End Class

    Public Class PromptPointResult
        Inherits PromptResult

        Public ReadOnly Property Value As Point3d

        Friend Sub New(status As PromptStatus, stringResult As String, value As Point3d)
            MyBase.New(status, stringResult)
            Me.Value = value
        End Sub
    End Class

    Public Class PromptDoubleResult
        Inherits PromptResult

        Public ReadOnly Property Value As Double

        Friend Sub New(status As PromptStatus, stringResult As String, value As Double)
            MyBase.New(status, stringResult)
            Me.Value = value
        End Sub
    End Class

    Public Class PromptIntegerResult
        Inherits PromptResult

        Public ReadOnly Property Value As Integer

        Friend Sub New(status As PromptStatus, stringResult As String, value As Integer)
            MyBase.New(status, stringResult)
            Me.Value = value
        End Sub
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult

        Public ReadOnly Property ObjectId As ObjectId
        Public ReadOnly Property PickedPoint As Point3d

        Friend Sub New(status As PromptStatus, id As ObjectId, pickedPoint As Point3d)
            MyBase.New(status, "")
            ObjectId = id
            Me.PickedPoint = pickedPoint
        End Sub
    End Class

    Public Class SelectedObject
        Public ReadOnly Property ObjectId As ObjectId

        Friend Sub New(id As ObjectId)
            ObjectId = id
        End Sub
    End Class

    Public Class SelectionSet
        Private ReadOnly mIds As List(Of ObjectId)

        Friend Sub New(ids As List(Of ObjectId))
            mIds = ids
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mIds.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As SelectedObject
            Get
                Return New SelectedObject(mIds(index))
            End Get
        End Property

        Public Function GetObjectIds() As ObjectId()
            Return mIds.ToArray()
        End Function
    End Class

    Public Class PromptSelectionResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As SelectionSet

        ''' <summary>OK with the set, or Error when it is empty.</summary>
        Friend Sub New(ids As List(Of ObjectId))
            Status = If(ids.Count = 0, PromptStatus.Error, PromptStatus.OK)
            If ids.Count > 0 Then Value = New SelectionSet(ids)
        End Sub

        Friend Sub New(status As PromptStatus)
            Me.Status = status
        End Sub
    End Class

    ''' <summary>
    ''' Conditions that must all hold: (0, DXF name), (1001, application), and groups between
    ''' (-4, "&lt;OR") and (-4, "OR&gt;") or "&lt;AND"/"AND&gt;".
    ''' </summary>
    Public Class SelectionFilter
        Private ReadOnly mValues As TypedValue()

        Public Sub New(value As TypedValue())
            mValues = value
        End Sub

        Friend Function Accepts(obj As DBObject) As Boolean
            Dim index As Integer = 0
            Return Group(obj, index, "AND>", False)
        End Function

        Private Function Group(obj As DBObject, ByRef index As Integer, closing As String, isOr As Boolean) As Boolean
            Dim result As Boolean = Not isOr
            While index < mValues.Length
                Dim tv As TypedValue = mValues(index)
                index += 1
                Dim ok As Boolean
                If tv.TypeCode = -4 Then
                    Dim marker As String = CStr(tv.Value).ToUpperInvariant()
                    If marker = closing Then Return result
                    ' A "<NOT" or "<XOR" marker opens a group that is combined as AND here.
                    ' AutoCAD negates a NOT group and exclusive-ors an XOR group.
                    ok = Group(obj, index, marker.Substring(1) & ">", marker = "<OR")
                Else
                    ok = Test(obj, tv)
                End If
                result = If(isOr, result OrElse ok, result AndAlso ok)
            End While
            Return result
        End Function

        Private Shared Function Test(obj As DBObject, tv As TypedValue) As Boolean
            Dim text As String = CStr(tv.Value)
            Select Case tv.TypeCode
                Case 0 : Return String.Equals(text, obj.DxfName, StringComparison.OrdinalIgnoreCase)
                Case 1001 : Return obj.GetXDataForApplication(text) IsNot Nothing
                ' Any other group code throws eInvalidInput, and code 0 is compared as one whole
                ' name. AutoCAD also filters on layer, color and other group codes, and it reads
                ' wildcard patterns such as comma-separated DXF names.
                Case Else : Throw New Runtime.Exception("eInvalidInput")
            End Select
        End Function
    End Class

    ''' <summary>Asks on the host's command line. End of input counts as Esc, "*Cancel*" is Esc, an empty line is Enter.</summary>
    Public Class Editor
        Private ReadOnly mDocument As Document

        Friend Sub New(document As Document)
            mDocument = document
        End Sub

        Public ReadOnly Property Document As Document
            Get
                Return mDocument
            End Get
        End Property

        ''' <summary>The world coordinate system: this host has no UCS command.</summary>
        Public ReadOnly Property CurrentUserCoordinateSystem As Matrix3d
            Get
                Return Matrix3d.Identity
            End Get
        End Property

        Public Sub WriteMessage(message As String)
            Host.Write(message)
        End Sub

        ''' <summary>The display is made from the drawing each time it is shown, so there is nothing to rebuild.</summary>
        Public Sub Regen()
        End Sub

        ''' <summary>Reads one answer; Nothing for Esc.</summary>
        Private Shared Function Ask(prompt As String) As String
            Dim line As String = Host.ReadLine(prompt)
            If line Is Nothing Then Host.Write("*Cancel*" & vbLf)
            If line Is Nothing OrElse line.Trim() = "*Cancel*" Then Return Nothing
            Return line.Trim()
        End Function

        ''' <summary>
        ''' Only an absolute "x,y" or "x,y,z" in invariant culture is read, with z left at 0 when it
        ''' is omitted. AutoCAD also accepts relative "@" and polar "distance&lt;angle" entries.
        ''' Here those fail to parse, and GetPoint then tries them as keywords.
        ''' </summary>
        Friend Shared Function ParsePoint(text As String, ByRef point As Point3d) As Boolean
            Dim parts As String() = text.Split(","c)
            If parts.Length < 2 OrElse parts.Length > 3 Then Return False
            Dim xyz(2) As Double
            For i As Integer = 0 To parts.Length - 1
                If Not Double.TryParse(parts(i).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, xyz(i)) Then Return False
            Next
            point = New Point3d(xyz)
            Return True
        End Function

        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Do
                Dim text As String = Ask(options.PromptText())
                If text Is Nothing Then Return New PromptPointResult(PromptStatus.Cancel, "", Point3d.Origin)
                If text = "" Then
                    If options.AllowNone Then Return New PromptPointResult(PromptStatus.None, "", Point3d.Origin)
                    Host.Write("Point or option keyword required." & vbLf)
                    Continue Do
                End If
                Dim p As Point3d
                If ParsePoint(text, p) Then Return New PromptPointResult(PromptStatus.OK, "", p)
                Dim keyword As String = options.Keywords.Match(text)
                If keyword IsNot Nothing Then Return New PromptPointResult(PromptStatus.Keyword, keyword, Point3d.Origin)
                Host.Write(If(options.Keywords.Names.Count > 0, "Point or option keyword required.", "Invalid point.") & vbLf)
            Loop
        End Function

        ''' <summary>A number, checked against AllowZero and AllowNegative; text is the answer, or Nothing for Esc.</summary>
        Private Function GetNumber(options As PromptNumericalOptions, isInteger As Boolean, ByRef status As PromptStatus, ByRef keyword As String) As Double
            Do
                Dim text As String = Ask(options.PromptText())
                If text Is Nothing Then status = PromptStatus.Cancel : Return 0
                If text = "" Then
                    If options.UseDefaultValue Then status = PromptStatus.OK : Return Double.Parse(options.DefaultText, CultureInfo.InvariantCulture)
                    If options.AllowNone Then status = PromptStatus.None : Return 0
                    Host.Write(If(isInteger, "Requires an integer value.", "Requires numeric value.") & vbLf)
                    Continue Do
                End If
                Dim value As Double
                Dim isNumber As Boolean
                If isInteger Then
                    Dim i As Integer
                    isNumber = Integer.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, i)
                    value = i
                Else
                    isNumber = Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, value)
                End If
                If Not isNumber Then
                    keyword = options.Keywords.Match(text)
                    If keyword IsNot Nothing Then status = PromptStatus.Keyword : Return 0
                    Host.Write(If(isInteger, "Requires an integer value or option keyword.", "Requires numeric value or option keyword.") & vbLf)
                ElseIf value = 0 AndAlso Not options.AllowZero Then
                    Host.Write("Value must be nonzero." & vbLf)
                ElseIf value < 0 AndAlso Not options.AllowNegative Then
                    Host.Write("Value must be positive." & vbLf)
                Else
                    status = PromptStatus.OK
                    Return value
                End If
            Loop
        End Function

        Public Function GetDouble(options As PromptDoubleOptions) As PromptDoubleResult
            Dim status As PromptStatus
            Dim keyword As String = ""
            Dim value As Double = GetNumber(options, False, status, keyword)
            Return New PromptDoubleResult(status, keyword, value)
        End Function

        Public Function GetInteger(options As PromptIntegerOptions) As PromptIntegerResult
            Dim status As PromptStatus
            Dim keyword As String = ""
            Dim value As Double = GetNumber(options, True, status, keyword)
            Return New PromptIntegerResult(status, keyword, CInt(value))
        End Function

        Public Function GetKeywords(options As PromptKeywordOptions) As PromptResult
            Do
                Dim text As String = Ask(options.PromptText())
                If text Is Nothing Then Return New PromptResult(PromptStatus.Cancel, "")
                If text = "" AndAlso options.AllowNone Then Return New PromptResult(PromptStatus.None, "")
                Dim keyword As String = If(text = "", Nothing, options.Keywords.Match(text))
                If keyword IsNot Nothing Then Return New PromptResult(PromptStatus.OK, keyword)
                Host.Write("Invalid option keyword." & vbLf)
            Loop
        End Function

        ''' <summary>Picks by a typed point: the nearest entity of the current space within the pick box.</summary>
        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Do
                Dim text As String = Ask(options.PromptText())
                If text Is Nothing Then Return New PromptEntityResult(PromptStatus.Cancel, ObjectId.Null, Point3d.Origin)
                If text = "" Then
                    If options.AllowNone Then Return New PromptEntityResult(PromptStatus.None, ObjectId.Null, Point3d.Origin)
                    Continue Do
                End If
                Dim p As Point3d
                If Not ParsePoint(text, p) Then
                    Host.Write("Invalid point." & vbLf)
                    Continue Do
                End If
                Dim picked As Entity = Pick(p)
                If picked IsNot Nothing AndAlso options.Allows(picked) Then Return New PromptEntityResult(PromptStatus.OK, picked.Id, p)
                Host.Write(options.RejectMessage.TrimStart(ControlChars.Cr, ControlChars.Lf) & vbLf)
            Loop
        End Function

        Private Function SpaceEntities() As List(Of Entity)
            Return mDocument.Database.Entities(mDocument.Database.CurrentSpaceId)
        End Function

        Friend Function Pick(p As Point3d) As Entity
            Dim best As Entity = Nothing
            Dim bestDistance As Double = Host.PickBox
            For Each ent In SpaceEntities()
                Dim d As Double = ent.DistanceTo(p)
                If d <= bestDistance Then
                    best = ent
                    bestDistance = d
                End If
            Next
            Return best
        End Function

        ''' <summary>The host's SELECT: points, ALL and L (the last entity made) until an empty line.</summary>
        Public Function GetSelection(options As PromptSelectionOptions, filter As SelectionFilter) As PromptSelectionResult
            Dim ids As New List(Of ObjectId)
            Do
                Dim text As String = Ask(options.MessageForAdding.TrimStart(ControlChars.Cr, ControlChars.Lf).TrimEnd(":"c, " "c) & ": ")
                If text Is Nothing Then Return New PromptSelectionResult(PromptStatus.Cancel)
                If text = "" Then Return New PromptSelectionResult(ids)
                Dim found As New List(Of Entity)
                Dim p As Point3d
                If String.Equals(text, "ALL", StringComparison.OrdinalIgnoreCase) Then
                    found = SpaceEntities()
                ElseIf String.Equals(text, "L", StringComparison.OrdinalIgnoreCase) Then
                    Dim all As List(Of Entity) = SpaceEntities()
                    If all.Count > 0 Then found.Add(all(all.Count - 1))
                ElseIf ParsePoint(text, p) Then
                    Dim picked As Entity = Pick(p)
                    If picked IsNot Nothing Then found.Add(picked)
                Else
                    Host.Write("*Invalid selection*" & vbLf)
                    Continue Do
                End If
                found = found.FindAll(Function(e) filter Is Nothing OrElse filter.Accepts(e))
                Dim added As Integer = 0
                For Each ent In found
                    If Not ids.Contains(ent.Id) Then ids.Add(ent.Id) : added += 1
                Next
                Host.Write(found.Count & " found" & If(added < found.Count, " (" & (found.Count - added) & " duplicate)", "") & vbLf)
            Loop
        End Function

        Public Function GetSelection(options As PromptSelectionOptions) As PromptSelectionResult
            Return GetSelection(options, Nothing)
        End Function

        Public Function SelectAll(filter As SelectionFilter) As PromptSelectionResult
            ' Only the current space is searched. AutoCAD's SelectAll also returns the entities of
            ' the drawing's other spaces.
            Return New PromptSelectionResult(SpaceEntities().FindAll(Function(e) filter Is Nothing OrElse filter.Accepts(e)).ConvertAll(Function(e) e.Id))
        End Function

        ''' <summary>The pickfirst set, seen only by commands flagged UsePickSet.</summary>
        Public Function SelectImplied() As PromptSelectionResult
            Return New PromptSelectionResult(Host.PickFirst.FindAll(Function(id) id.IsValid AndAlso Not id.IsErased))
        End Function
    End Class

End Namespace
