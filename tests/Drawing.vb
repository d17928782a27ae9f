Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Runs the plug-in as a user does, through the host's command line, and reads the drawing it leaves.</summary>
Public Module Drawing
    Private mLoaded As Boolean

    ''' <summary>A new drawing; the lines are typed one by one; returns what the command line printed.</summary>
    Public Function Run(ParamArray lines As String()) As String
        If Not mLoaded Then Host.Load(GetType(zalranex.AutoRebar.Commands).Assembly) : mLoaded = True
        Dim output As New StringWriter
        Host.Run(New StringReader(String.Join(vbLf, lines) & vbLf), output, True)
        Return output.ToString()
    End Function

    ''' <summary>The entities of model space of type T.</summary>
    Public Function Entities(Of T As Entity)() As List(Of T)
        Dim db As Database = Application.DocumentManager.MdiActiveDocument.Database
        Dim result As New List(Of T)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim space As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            For Each id As ObjectId In space
                Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead)
                If TypeOf ent Is T Then result.Add(ent)
            Next
        End Using
        Return result
    End Function

    ''' <summary>The values of an application's xdata after its name.</summary>
    Public Function XValues(obj As DBObject, app As String) As Object()
        Dim rb As ResultBuffer = obj.GetXDataForApplication(app)
        If rb Is Nothing Then Return Nothing
        Return rb.AsArray().Skip(1).Select(Function(tv) tv.Value).ToArray()
    End Function
End Module
