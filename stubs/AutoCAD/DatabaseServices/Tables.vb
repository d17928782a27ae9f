' Stand-in for AutoCAD: symbol tables and their records.
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>Records by name (case-insensitive); erased records are not found.</summary>
    Public Class SymbolTable
        Inherits DBObject
        Implements IEnumerable

        Private mRecords As New List(Of SymbolTableRecord)

        Protected Friend Overrides Sub CopyLists()
            mRecords = New List(Of SymbolTableRecord)(mRecords)
        End Sub

        Private Function Find(key As String) As SymbolTableRecord
            Return mRecords.Find(Function(r) Not r.IsErased AndAlso String.Equals(r.Name, key, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function Has(key As String) As Boolean
            Return Find(key) IsNot Nothing
        End Function

        Default Public ReadOnly Property Item(key As String) As ObjectId
            Get
                Dim record As SymbolTableRecord = Find(key)
                If record Is Nothing Then Throw New Runtime.Exception("eKeyNotFound")
                Return record.Id
            End Get
        End Property

        Public Function Add(value As SymbolTableRecord) As ObjectId
            If String.IsNullOrEmpty(value.Name) Then Throw New Runtime.Exception("eInvalidInput")
            If Has(value.Name) Then Throw New Runtime.Exception("eDuplicateRecordName")
            AssertWrite()
            Database.Register(value)
            mRecords.Add(value)
            Return value.Id
        End Function

        Public Function GetEnumerator() As ListEnumerator(Of ObjectId)
            Return New ListEnumerator(Of ObjectId)(mRecords.FindAll(Function(r) Not r.IsErased).ConvertAll(Function(r) r.Id))
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class SymbolTableRecord
        Inherits DBObject

        Private mName As String

        Public Property Name As String
            Get
                Return mName
            End Get
            Set(value As String)
                AssertWrite()
                mName = value
            End Set
        End Property
    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class TextStyleTable
        Inherits SymbolTable
    End Class

    Public Class RegAppTable
        Inherits SymbolTable
    End Class

    Public Class LinetypeTable
        Inherits SymbolTable
    End Class

    Public Class RegAppTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class LinetypeTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord

        Private mColor As Color = Color.FromColorIndex(ColorMethod.ByAci, 7)
        Private mLineWeight As LineWeight = LineWeight.ByLineWeightDefault
        Private mLinetypeObjectId As ObjectId

        Public Property Color As Color
            Get
                Return mColor
            End Get
            Set(value As Color)
                AssertWrite()
                mColor = value
            End Set
        End Property

        Public Property LineWeight As LineWeight
            Get
                Return mLineWeight
            End Get
            Set(value As LineWeight)
                AssertWrite()
                mLineWeight = value
            End Set
        End Property

        Public Property LinetypeObjectId As ObjectId
            Get
                Return mLinetypeObjectId
            End Get
            Set(value As ObjectId)
                AssertWrite()
                mLinetypeObjectId = value
            End Set
        End Property
    End Class

    Public Class TextStyleTableRecord
        Inherits SymbolTableRecord

        Private mAnnotative As AnnotativeStates = AnnotativeStates.False
        Private mTextSize As Double
        Private mFont As New FontDescriptor("", False, False, 0, 0)

        Public Property Annotative As AnnotativeStates
            Get
                Return mAnnotative
            End Get
            Set(value As AnnotativeStates)
                AssertWrite()
                mAnnotative = value
            End Set
        End Property

        Public Property TextSize As Double
            Get
                Return mTextSize
            End Get
            Set(value As Double)
                AssertWrite()
                mTextSize = value
            End Set
        End Property

        Public Property Font As FontDescriptor
            Get
                Return mFont
            End Get
            Set(value As FontDescriptor)
                AssertWrite()
                mFont = value
            End Set
        End Property
    End Class

    ''' <summary>A space or block definition: its entities, in the order they were appended.</summary>
    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable

        Private mEntities As New List(Of Entity)

        Public Shared ReadOnly Property ModelSpace As String
            Get
                Return "*Model_Space"
            End Get
        End Property

        Public Shared ReadOnly Property PaperSpace As String
            Get
                Return "*Paper_Space"
            End Get
        End Property

        Protected Friend Overrides Sub CopyLists()
            mEntities = New List(Of Entity)(mEntities)
        End Sub

        ''' <summary>The entities not erased.</summary>
        Friend ReadOnly Property Entities As List(Of Entity)
            Get
                Return mEntities.FindAll(Function(e) Not e.IsErased)
            End Get
        End Property

        Public Function AppendEntity(entity As Entity) As ObjectId
            AssertWrite()
            If Database Is Nothing Then Throw New Runtime.Exception("eNoDatabase")
            If Not Database.LayerTable.Has(entity.Layer) Then Throw New Runtime.Exception("eKeyNotFound")
            Database.Register(entity)
            entity.mOwner = Me
            mEntities.Add(entity)
            Return entity.Id
        End Function

        ''' <summary>The references to this block in the drawing, erased ones left out.</summary>
        Public Function GetBlockReferenceIds(directOnly As Boolean, forceValidity As Boolean) As ObjectIdCollection
            ' Both arguments are ignored here. The references are gathered only from the top level
            ' of every block table record, the spaces included. AutoCAD, when directOnly is False,
            ' also returns the references that reach this block through nested blocks.
            Dim ids As New ObjectIdCollection
            Dim bt As SymbolTable = DirectCast(Database.BlockTableId.Target, SymbolTable)
            For Each btrId As ObjectId In bt
                For Each ent In DirectCast(btrId.Target, BlockTableRecord).Entities
                    If TypeOf ent Is BlockReference AndAlso DirectCast(ent, BlockReference).BlockTableRecord = Id Then ids.Add(ent.Id)
                Next
            Next
            Return ids
        End Function

        ''' <summary>This host makes no anonymous blocks (no dynamic blocks).</summary>
        Public Function GetAnonymousBlockIds() As ObjectIdCollection
            Return New ObjectIdCollection
        End Function

        ''' <summary>Over a copy of the list, so entities may be erased during a For Each.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Entities.ConvertAll(Function(e) e.Id).GetEnumerator()
        End Function
    End Class

End Namespace
