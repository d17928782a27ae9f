' Stand-in for AutoCAD: the host program. It loads the plug-in, finds its <CommandMethod> commands and
' runs them from a command line read from standard input, with a few of AutoCAD's own commands.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Host
        ''' <summary>How far from a typed point, in drawing units, an entity is still picked.</summary>
        Public Const PickBox As Double = 0.05

        Private Shared mInput As TextReader
        Private Shared mOutput As TextWriter
        Private Shared mEcho As Boolean
        Private Shared mAtLineStart As Boolean = True
        Private Shared ReadOnly mQueued As New Queue(Of String)
        Private Shared ReadOnly mCommands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly mInstances As New Dictionary(Of KeyValuePair(Of Document, Type), Object)
        Private Shared mRunning As MethodInfo
        Private Shared mPickFirst As New List(Of ObjectId)

        ''' <summary>A test's hook: it gets each form that ShowModalDialog shows, to work it and close it.</summary>
        Public Shared Property DialogHandler As Action(Of Form)

        ''' <summary>mono AutoCAD.exe plugin.dll — commands and answers come from standard input.</summary>
        Public Shared Function Main(args As String()) As Integer
            If args.Length <> 1 Then
                Console.Error.WriteLine("usage: mono AutoCAD.exe <plug-in dll>")
                Return 2
            End If
            Load(Assembly.LoadFrom(args(0)))
            Run(Console.In, Console.Out, Console.IsInputRedirected)
            Return 0
        End Function

        ''' <summary>Finds the plug-in's commands.</summary>
        Public Shared Sub Load(plugin As Assembly)
            For Each type In plugin.GetTypes()
                For Each method In type.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static)
                    For Each attribute As CommandMethodAttribute In method.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                        mCommands(attribute.GlobalName) = method
                    Next
                Next
            Next
        End Sub

        ''' <summary>Starts a new drawing and reads commands until the input ends.</summary>
        Public Shared Sub Run(input As TextReader, output As TextWriter, echo As Boolean)
            ' The thread runs under the invariant culture, so numbers are parsed and printed with
            ' a dot whatever the machine's settings; AutoCAD leaves the thread's culture as the
            ' user set it.
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
            Thread.CurrentThread.CurrentUICulture = CultureInfo.InvariantCulture
            mInput = input
            mOutput = output
            mEcho = echo
            mAtLineStart = True
            mQueued.Clear()
            mInstances.Clear()
            mPickFirst = New List(Of ObjectId)
            Application.NewSession()
            Do
                Dim line As String = ReadLine("Command: ")
                If line Is Nothing Then Exit Do
                line = line.Trim()
                If line <> "" Then RunCommand(If(line.StartsWith("_"), line.Substring(1), line))
            Loop
            Write(vbLf)
            output.Flush()
        End Sub

        Friend Shared ReadOnly Property PickFirst As List(Of ObjectId)
            Get
                Dim flags As CommandFlags = CommandFlags.Modal
                If mRunning IsNot Nothing Then flags = DirectCast(mRunning.GetCustomAttributes(GetType(CommandMethodAttribute), False)(0), CommandMethodAttribute).Flags
                Return If((flags And CommandFlags.UsePickSet) <> 0, mPickFirst, New List(Of ObjectId))
            End Get
        End Property

        Private Shared Sub RunCommand(name As String)
            Dim doc As Document = Application.DocumentManager.MdiActiveDocument
            Dim pickFirst As List(Of ObjectId) = mPickFirst
            mPickFirst = New List(Of ObjectId)
            Try
                Dim method As MethodInfo = Nothing
                If mCommands.TryGetValue(name, method) Then
                    mPickFirst = pickFirst
                    mRunning = method
                    Dim target As Object = Nothing
                    If Not method.IsStatic Then
                        Dim key As New KeyValuePair(Of Document, Type)(doc, method.DeclaringType)
                        If Not mInstances.TryGetValue(key, target) Then
                            target = Activator.CreateInstance(method.DeclaringType)
                            mInstances.Add(key, target)
                        End If
                    End If
                    method.Invoke(target, Nothing)
                    mPickFirst = New List(Of ObjectId)
                ElseIf Not HostCommand(name.ToUpperInvariant(), doc) Then
                    Write("Unknown command """ & name.ToUpperInvariant() & """.  Press F1 for help." & vbLf)
                End If
            Catch ex As System.Exception
                ' An exception that escapes a command is printed to the output, the transactions
                ' it left open are disposed and the command line carries on, where AutoCAD reports
                ' an unhandled exception in a dialog.
                Dim inner As System.Exception = If(TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
                mPickFirst = New List(Of ObjectId)
                Write(vbLf & "Unhandled exception in command " & name.ToUpperInvariant() & ": " & inner.ToString() & vbLf)
                While doc.Database.Transactions.Count > 0
                    doc.Database.Transactions(0).Dispose()
                End While
            Finally
                mRunning = Nothing
            End Try
            doc.RaiseCommandEnded()
        End Sub

        ''' <summary>AutoCAD's own commands that the plug-in's jobs need.</summary>
        Private Shared Function HostCommand(name As String, doc As Document) As Boolean
            Dim ed As Editor = doc.Editor
            Dim db As Database = doc.Database
            Select Case name
                Case "LINE", "PLINE"
                    Dim points As New List(Of Geometry.Point3d)
                    Do
                        ' LINE and PLINE use the same prompts here and add their entities only
                        ' once an answer other than a point ends the input; AutoCAD's LINE asks
                        ' for a first point, adds each segment as it is given and offers options
                        ' such as Close and Undo.
                        Dim res As PromptPointResult = ed.GetPoint(New PromptPointOptions(If(points.Count = 0, "Specify start point", "Specify next point")) With {.AllowNone = True})
                        If res.Status <> PromptStatus.OK Then Exit Do
                        points.Add(res.Value)
                    Loop
                    If points.Count < 2 Then Return True
                    Dim entities As New List(Of Entity)
                    If name = "LINE" Then
                        For i As Integer = 1 To points.Count - 1
                            entities.Add(New Line(points(i - 1), points(i)))
                        Next
                    Else
                        ' Vertices are straight and of zero width; AutoCAD's PLINE also offers arc
                        ' and width options.
                        Dim pl As New Polyline
                        For Each p In points
                            pl.AddVertexAt(pl.NumberOfVertices, New Geometry.Point2d(p.X, p.Y), 0, 0, 0)
                        Next
                        entities.Add(pl)
                    End If
                    AddToCurrentSpace(db, entities)
                Case "DIMALIGNED"
                    Dim p(2) As Geometry.Point3d
                    Dim messages As String() = {"Specify first extension line origin", "Specify second extension line origin", "Specify dimension line location"}
                    For i As Integer = 0 To 2
                        Dim res As PromptPointResult = ed.GetPoint(New PromptPointOptions(messages(i)))
                        If res.Status <> PromptStatus.OK Then Return True
                        p(i) = res.Value
                    Next
                    ' The dimension gets ObjectId.Null as its style, where AutoCAD's DIMALIGNED
                    ' uses the current dimension style.
                    Dim dimension As New AlignedDimension(p(0), p(1), p(2), "", ObjectId.Null)
                    AddToCurrentSpace(db, New List(Of Entity) From {dimension})
                    Write("Dimension text = " & DBObject.Num(dimension.Measurement) & vbLf)
                Case "SELECT"
                    Dim res As PromptSelectionResult = ed.GetSelection(New PromptSelectionOptions)
                    If res.Status = PromptStatus.OK Then mPickFirst = New List(Of ObjectId)(res.Value.GetObjectIds())
                Case "LIST", "EXPLODE", "REGEN"
                    Dim ids As ObjectId()
                    If name = "REGEN" Then
                        ed.Regen()
                        ids = db.Entities(db.CurrentSpaceId).ConvertAll(Function(e) e.Id).ToArray()
                    Else
                        Dim res As PromptSelectionResult = ed.GetSelection(New PromptSelectionOptions)
                        If res.Status <> PromptStatus.OK Then Return True
                        ids = res.Value.GetObjectIds()
                    End If
                    For Each id In ids
                        Using tr As Transaction = db.TransactionManager.StartTransaction()
                            Dim ent As Entity = DirectCast(tr.GetObject(id, If(name = "EXPLODE", OpenMode.ForWrite, OpenMode.ForRead)), Entity)
                            Select Case name
                                Case "LIST" : PropertiesOverrule.ListEntity(ent) : Write(vbLf)
                                Case "REGEN"
                                    Dim wd As New WorldDraw
                                    wd.Draw(ent)
                                    For Each drawn In wd.Lines
                                        Write(drawn & vbLf)
                                    Next
                                Case "EXPLODE"
                                    Dim pieces As New DBObjectCollection
                                    Try
                                        ent.Explode(pieces)
                                    Catch ex As Runtime.Exception When ex.Message = "eCannotExplode"
                                        Write("1 could not be exploded." & vbLf)
                                        Continue For
                                    End Try
                                    Dim space As BlockTableRecord = DirectCast(tr.GetObject(ent.mOwner.Id, OpenMode.ForWrite), BlockTableRecord)
                                    For Each piece As Entity In pieces
                                        space.AppendEntity(piece)
                                        tr.AddNewlyCreatedDBObject(piece, True)
                                    Next
                                    ent.Erase()
                            End Select
                            tr.Commit()
                        End Using
                    Next
                Case Else
                    Return False
            End Select
            Return True
        End Function

        Private Shared Sub AddToCurrentSpace(db As Database, entities As List(Of Entity))
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim space As BlockTableRecord = DirectCast(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                For Each ent In entities
                    space.AppendEntity(ent)
                    tr.AddNewlyCreatedDBObject(ent, True)
                Next
                tr.Commit()
            End Using
        End Sub

        ''' <summary>Queues text as typed input: each space or line end ends one answer.</summary>
        Friend Shared Sub Queue(text As String)
            Dim parts As String() = text.Replace(vbCr, "").Split(" "c, ControlChars.Lf)
            For i As Integer = 0 To parts.Length - 1
                If i < parts.Length - 1 OrElse parts(i) <> "" Then mQueued.Enqueue(parts(i))
            Next
        End Sub

        ''' <summary>Shows the prompt and reads one answer, queued input first; Nothing at the end of input.</summary>
        Friend Shared Function ReadLine(prompt As String) As String
            If Not mAtLineStart Then Write(vbLf)
            Write(prompt)
            Dim line As String
            If mQueued.Count > 0 Then
                line = mQueued.Dequeue()
                Write(line & vbLf)
                Return line
            End If
            line = mInput.ReadLine()
            If mEcho Then Write(line & vbLf) Else mAtLineStart = True
            Return line
        End Function

        Friend Shared Sub Write(text As String)
            If text = "" Then Return
            text = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
            If mAtLineStart AndAlso text.StartsWith(vbLf) Then text = text.Substring(1)
            If text = "" Then Return
            mOutput.Write(text.Replace(vbLf, Environment.NewLine))
            mAtLineStart = text.EndsWith(vbLf)
        End Sub
    End Class

End Namespace
