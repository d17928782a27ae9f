' Stand-in for AutoCAD: the application, its documents and their events.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        Private Shared mDocumentManager As DocumentCollection

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                If mDocumentManager Is Nothing Then mDocumentManager = New DocumentCollection
                Return mDocumentManager
            End Get
        End Property

        ''' <summary>Starts over with one new, empty document (the host's start).</summary>
        Friend Shared Sub NewSession()
            mDocumentManager = New DocumentCollection
        End Sub

        ''' <summary>Shows the form modally; Host.DialogHandler, when set, works it once it is shown.</summary>
        Public Shared Function ShowModalDialog(formToShow As Form) As DialogResult
            Dim handler As Action(Of Form) = Host.DialogHandler
            If handler IsNot Nothing Then AddHandler formToShow.Shown, Sub() handler(formToShow)
            ' The form is shown with no owner window here, whereas AutoCAD shows it as a child of
            ' its main window.
            Return formToShow.ShowDialog()
        End Function
    End Class

    Public Class DocumentCollectionEventArgs
        Inherits EventArgs

        Public ReadOnly Property Document As Document

        Friend Sub New(document As Document)
            Me.Document = document
        End Sub
    End Class

    Public Delegate Sub DocumentCollectionEventHandler(sender As Object, e As DocumentCollectionEventArgs)

    Public Class DocumentCollection
        Implements IEnumerable

        Private ReadOnly mDocuments As New List(Of Document)

        Public Event DocumentCreated As DocumentCollectionEventHandler

        Friend Sub New()
            mDocuments.Add(New Document)
        End Sub

        Public ReadOnly Property MdiActiveDocument As Document
            Get
                Return mDocuments(mDocuments.Count - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mDocuments.GetEnumerator()
        End Function
    End Class

    Public Class CommandEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub CommandEventHandler(sender As Object, e As CommandEventArgs)

    Public Class Document
        Inherits DisposableWrapper

        Private ReadOnly mDatabase As New Database(True, False)
        Private ReadOnly mEditor As Editor
        Private ReadOnly mTransactionManager As TransactionManager

        Public Event CommandEnded As CommandEventHandler

        Friend Sub New()
            mEditor = New Editor(Me)
            mTransactionManager = New TransactionManager(mDatabase)
        End Sub

        Public ReadOnly Property Database As Database
            Get
                Return mDatabase
            End Get
        End Property

        Public ReadOnly Property Editor As Editor
            Get
                Return mEditor
            End Get
        End Property

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return mTransactionManager
            End Get
        End Property

        ''' <summary>Queues the text as typed input; a space or a line end ends each answer.</summary>
        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            ' The activate, wrapUpInactiveDoc and echoCommand arguments are ignored here. AutoCAD
            ' uses activate to bring the document forward and echoCommand to echo the text on the
            ' command line.
            Host.Queue(command)
        End Sub

        Friend Sub RaiseCommandEnded()
            RaiseEvent CommandEnded(Me, New CommandEventArgs)
        End Sub
    End Class

    ''' <summary>The document's transaction manager; it shares the transactions of the document's database.</summary>
    Public Class TransactionManager
        Inherits DatabaseServices.TransactionManager

        Friend Sub New(database As Database)
            MyBase.New(database)
        End Sub
    End Class

End Namespace
