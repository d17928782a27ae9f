' Stand-in for AutoCAD: the drawing database, its ids, handles and transactions (in memory).
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
    End Enum

    Public Enum FileOpenMode
        OpenForReadAndAllShare = 3
    End Enum

    Public Enum DuplicateRecordCloning
        Replace = 2
    End Enum

    Public Structure Handle
        Friend ReadOnly Value As Long

        Public Sub New(value As Long)
            Me.Value = value
        End Sub

        ''' <summary>Upper-case hex, as AutoCAD writes handles.</summary>
        Public Overrides Function ToString() As String
            Return Value.ToString("X")
        End Function
    End Structure

    Public Structure ObjectId
        Friend ReadOnly Target As DBObject

        Friend Sub New(target As DBObject)
            Me.Target = target
        End Sub

        Public Shared ReadOnly Property Null As ObjectId
            Get
                Return New ObjectId
            End Get
        End Property

        Public ReadOnly Property IsNull As Boolean
            Get
                Return Target Is Nothing
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Target IsNot Nothing AndAlso Target.Database IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return Target IsNot Nothing AndAlso Target.IsErased
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return Target?.Database
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return If(Target Is Nothing, New Handle(0), Target.Handle)
            End Get
        End Property

        Public ReadOnly Property ObjectClass As RXClass
            Get
                Return RXObject.GetClass(Target.GetType())
            End Get
        End Property

        ''' <summary>Opens the object in the top transaction of its database.</summary>
        Public Function GetObject(mode As OpenMode) As DBObject
            If Not IsValid Then Throw New Runtime.Exception("eNullObjectId")
            Dim tr As Transaction = Target.Database.TopTransaction
            If tr Is Nothing Then Throw New Runtime.Exception("eNoActiveTransactions")
            Return tr.GetObject(Me, mode)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is ObjectId AndAlso DirectCast(obj, ObjectId).Target Is Target
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return If(Target Is Nothing, 0, Target.GetHashCode())
        End Function

        Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
            Return a.Target Is b.Target
        End Operator

        Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
            Return a.Target IsNot b.Target
        End Operator
    End Structure

    Public Class ObjectEventArgs
        Inherits EventArgs

        Public ReadOnly Property DBObject As DBObject

        Friend Sub New(dbObject As DBObject)
            Me.DBObject = dbObject
        End Sub
    End Class

    Public Delegate Sub ObjectEventHandler(sender As Object, e As ObjectEventArgs)

    Public Class HostApplicationServices
        Inherits RXObject

        Public Shared ReadOnly Property WorkingDatabase As Database
            Get
                ' This is always the active document's database here. In AutoCAD, a plug-in can
                ' set the working database to another one.
                Return Application.DocumentManager.MdiActiveDocument?.Database
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A drawing held in memory. A new one has model and paper space, layer 0, text style Standard,
    ''' linetype Continuous and the regapp ACAD.
    ''' </summary>
    Public Class Database
        Inherits RXObject

        Private mNextHandle As Long = 1
        Private ReadOnly mObjects As New Dictionary(Of Long, DBObject)
        Friend ReadOnly Transactions As New List(Of Transaction)
        Private ReadOnly mTransactionManager As TransactionManager
        Private mBlockTable, mLayerTable, mTextStyleTable, mRegAppTable, mLinetypeTable As SymbolTable
        Private mModelSpace As BlockTableRecord

        Public Event ObjectModified As ObjectEventHandler

        ''' <summary>
        ''' noDocument is ignored here, unlike AutoCAD, which uses it to tell whether the database
        ''' belongs to a document.
        ''' </summary>
        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            mTransactionManager = New TransactionManager(Me)
            ' With buildDefaultDrawing False, nothing is built, so the table id properties and
            ' CurrentSpaceId then throw a NullReferenceException. In AutoCAD, such an empty
            ' database is meant to be filled by ReadDwgFile, which this stub cannot do.
            If Not buildDefaultDrawing Then Return
            Using tr As Transaction = mTransactionManager.StartTransaction()
                mBlockTable = AddTable(New BlockTable)
                mLayerTable = AddTable(New LayerTable)
                mTextStyleTable = AddTable(New TextStyleTable)
                mRegAppTable = AddTable(New RegAppTable)
                mLinetypeTable = AddTable(New LinetypeTable)
                mModelSpace = New BlockTableRecord With {.Name = BlockTableRecord.ModelSpace}
                mBlockTable.Add(mModelSpace)
                mBlockTable.Add(New BlockTableRecord With {.Name = BlockTableRecord.PaperSpace})
                mLayerTable.Add(New LayerTableRecord With {.Name = "0"})
                mTextStyleTable.Add(New TextStyleTableRecord With {.Name = "Standard"})
                mRegAppTable.Add(New RegAppTableRecord With {.Name = "ACAD"})
                mLinetypeTable.Add(New LinetypeTableRecord With {.Name = "Continuous"})
                tr.Commit()
            End Using
        End Sub

        Private Function AddTable(table As SymbolTable) As SymbolTable
            Register(table)
            Return table
        End Function

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return mTransactionManager
            End Get
        End Property

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return mBlockTable.Id
            End Get
        End Property

        Public ReadOnly Property LayerTableId As ObjectId
            Get
                Return mLayerTable.Id
            End Get
        End Property

        Public ReadOnly Property TextStyleTableId As ObjectId
            Get
                Return mTextStyleTable.Id
            End Get
        End Property

        Public ReadOnly Property RegAppTableId As ObjectId
            Get
                Return mRegAppTable.Id
            End Get
        End Property

        Public ReadOnly Property LinetypeTableId As ObjectId
            Get
                Return mLinetypeTable.Id
            End Get
        End Property

        Public ReadOnly Property CurrentSpaceId As ObjectId
            Get
                ' This is always model space here. In AutoCAD, it is the paper space block while a
                ' layout is current.
                Return mModelSpace.Id
            End Get
        End Property

        ''' <summary>The X axis of the current UCS: the world X axis, as this host has no UCS command.</summary>
        Public ReadOnly Property Ucsxdir As Vector3d
            Get
                Return Vector3d.XAxis
            End Get
        End Property

        Public Function TryGetObjectId(handle As Handle, ByRef id As ObjectId) As Boolean
            Dim obj As DBObject = Nothing
            If Not mObjects.TryGetValue(handle.Value, obj) Then Return False
            id = obj.Id
            Return True
        End Function

        Public Sub ReadDwgFile(fileName As String, mode As FileOpenMode, allowCPConversion As Boolean, password As String)
            ' This always throws, so no drawing file can be read here. AutoCAD loads the file into
            ' this database.
            Throw New NotSupportedException("Database.ReadDwgFile")
        End Sub

        Public Function Insert(blockName As String, dataBase As Database, preserveSourceDatabase As Boolean) As ObjectId
            ' This always throws. AutoCAD inserts the other database as a block definition and
            ' returns its id.
            Throw New NotSupportedException("Database.Insert")
        End Function

        Public Sub WblockCloneObjects(identifiers As ObjectIdCollection, id As ObjectId, mapping As IdMapping, cloning As DuplicateRecordCloning, deferTranslation As Boolean)
            ' This always throws. AutoCAD copies the objects into the owner given by id and fills
            ' the mapping.
            Throw New NotSupportedException("Database.WblockCloneObjects")
        End Sub

        Friend ReadOnly Property TopTransaction As Transaction
            Get
                Return If(Transactions.Count = 0, Nothing, Transactions(Transactions.Count - 1))
            End Get
        End Property

        Friend ReadOnly Property LayerTable As SymbolTable
            Get
                Return mLayerTable
            End Get
        End Property

        Friend ReadOnly Property RegAppTable As SymbolTable
            Get
                Return mRegAppTable
            End Get
        End Property

        ''' <summary>Makes obj database-resident: it gets a handle, and the top transaction records it as new.</summary>
        Friend Sub Register(obj As DBObject)
            If obj.Database IsNot Nothing Then Throw New Runtime.Exception("eAlreadyInDb")
            Dim tr As Transaction = TopTransaction
            If tr Is Nothing Then Throw New Runtime.Exception("eNoActiveTransactions")
            obj.mDatabase = Me
            obj.mHandle = mNextHandle
            mObjects.Add(mNextHandle, obj)
            mNextHandle += 1
            tr.Added.Add(obj)
            tr.WriteOpen.Add(obj)
        End Sub

        ''' <summary>Takes a new object out again when the transaction that added it is aborted.</summary>
        Friend Sub Unregister(obj As DBObject)
            mObjects.Remove(obj.mHandle)
            obj.mDatabase = Nothing
            obj.mHandle = 0
        End Sub

        Friend Sub RaiseObjectModified(obj As DBObject)
            RaiseEvent ObjectModified(Me, New ObjectEventArgs(obj))
        End Sub

        Friend Function Entities(spaceId As ObjectId) As List(Of Entity)
            Return DirectCast(spaceId.Target, BlockTableRecord).Entities
        End Function
    End Class

    Public Class TransactionManager
        Inherits RXObject

        Friend ReadOnly Database As Database

        Friend Sub New(database As Database)
            Me.Database = database
        End Sub

        ''' <summary>Starts a transaction nested in the one open, if any.</summary>
        Public Function StartTransaction() As Transaction
            Dim tr As New Transaction(Database, Database.TopTransaction)
            Database.Transactions.Add(tr)
            Return tr
        End Function
    End Class

    ''' <summary>
    ''' Records what is done through it: the state of each object before its first change, the
    ''' objects added and those opened for write. Commit hands all that to the enclosing transaction,
    ''' or, for the outermost one, makes it final and raises ObjectModified; Dispose without Commit
    ''' undoes it, together with the transactions nested in it.
    ''' </summary>
    Public Class Transaction
        Inherits RXObject

        Private ReadOnly mDatabase As Database
        Private ReadOnly mParent As Transaction
        Private mEnded As Boolean
        Friend ReadOnly Snapshots As New Dictionary(Of DBObject, DBObject)
        Friend ReadOnly Added As New List(Of DBObject)
        Friend ReadOnly Modified As New List(Of DBObject)
        Friend ReadOnly WriteOpen As New HashSet(Of DBObject)

        Friend Sub New(database As Database, parent As Transaction)
            mDatabase = database
            mParent = parent
        End Sub

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            If mEnded Then Throw New Runtime.Exception("eInvalidInput")
            If Not id.IsValid Then Throw New Runtime.Exception("eNullObjectId")
            If id.IsErased Then Throw New Runtime.Exception("eWasErased")
            If mode = OpenMode.ForWrite Then WriteOpen.Add(id.Target)
            Return id.Target
        End Function

        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            ' This only checks that obj is already in this database, which Register has done. The
            ' add argument is ignored and nothing is recorded. AutoCAD instead makes the
            ' transaction take charge of the new object, or leaves it out when add is False.
            If obj.Database IsNot mDatabase Then Throw New Runtime.Exception("eNotInDatabase")
        End Sub

        ''' <summary>Called before obj changes: keeps its earlier state for an abort.</summary>
        Friend Sub RecordChange(obj As DBObject)
            If Added.Contains(obj) OrElse Snapshots.ContainsKey(obj) Then Return
            Snapshots.Add(obj, obj.CopyState())
            Modified.Add(obj)
        End Sub

        Public Sub Commit()
            If mEnded Then Throw New Runtime.Exception("eInvalidInput")
            If mDatabase.TopTransaction IsNot Me Then Throw New Runtime.Exception("eNotTopTransaction")
            mEnded = True
            mDatabase.Transactions.Remove(Me)
            If mParent IsNot Nothing Then
                For Each pair In Snapshots
                    If Not mParent.Added.Contains(pair.Key) AndAlso Not mParent.Snapshots.ContainsKey(pair.Key) Then
                        mParent.Snapshots.Add(pair.Key, pair.Value)
                        mParent.Modified.Add(pair.Key)
                    End If
                Next
                mParent.Added.AddRange(Added)
                mParent.WriteOpen.UnionWith(WriteOpen)
            Else
                For Each obj In Modified
                    mDatabase.RaiseObjectModified(obj)
                Next
            End If
        End Sub

        Protected Overrides Sub OnDispose()
            If mEnded Then Return
            While mDatabase.TopTransaction IsNot Me AndAlso mDatabase.Transactions.Contains(Me)
                mDatabase.TopTransaction.Dispose()
            End While
            mEnded = True
            mDatabase.Transactions.Remove(Me)
            For Each pair In Snapshots
                pair.Key.RestoreFrom(pair.Value)
            Next
            For i As Integer = Added.Count - 1 To 0 Step -1
                mDatabase.Unregister(Added(i))
            Next
        End Sub
    End Class

    Public Structure IdPair
        Public ReadOnly Property Value As ObjectId
    End Structure

    Public Class IdMapping
        Inherits RXObject

        Default Public ReadOnly Property Item(key As ObjectId) As IdPair
            Get
                ' This always throws. AutoCAD gives the pair that maps a source id to its clone.
                Throw New NotSupportedException("IdMapping.Item")
            End Get
        End Property
    End Class

End Namespace
