' Stand-in for AutoCAD: database objects, entities, xdata and the collections the plug-in uses.
Imports System.Globalization
Imports System.Reflection
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Class DBObject
        Inherits Drawable

        Friend mDatabase As Database
        Friend mHandle As Long
        Friend mErased As Boolean
        ''' <summary>The xdata by application, in the order the applications were first set.</summary>
        Friend mXData As New List(Of KeyValuePair(Of String, TypedValue()))

        Public ReadOnly Property Database As Database
            Get
                Return mDatabase
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(mHandle)
            End Get
        End Property

        Public ReadOnly Property Id As ObjectId
            Get
                Return If(mDatabase Is Nothing, ObjectId.Null, New ObjectId(Me))
            End Get
        End Property

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return Id
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return mErased
            End Get
        End Property

        Public Sub [Erase]()
            [Erase](True)
        End Sub

        Public Sub [Erase](erasing As Boolean)
            AssertWrite()
            mErased = erasing
        End Sub

        Public Sub UpgradeOpen()
            If mDatabase Is Nothing Then Return
            Dim tr As Transaction = mDatabase.TopTransaction
            If tr Is Nothing Then Throw New Runtime.Exception("eNoActiveTransactions")
            tr.WriteOpen.Add(Me)
        End Sub

        ''' <summary>All the xdata: for each application (1001, name) and its values.</summary>
        Public Property XData As ResultBuffer
            Get
                If mXData.Count = 0 Then Return Nothing
                Dim rb As New ResultBuffer
                For Each pair In mXData
                    rb.Add(New TypedValue(1001, pair.Key))
                    For Each value In pair.Value
                        rb.Add(value)
                    Next
                Next
                Return rb
            End Get
            Set(value As ResultBuffer)
                AssertWrite()
                If value Is Nothing Then Return
                Dim app As String = Nothing
                Dim values As New List(Of TypedValue)
                For Each tv In value.AsArray()
                    If tv.TypeCode = 1001 Then
                        If app IsNot Nothing Then SetXData(app, values)
                        app = CStr(tv.Value)
                        values = New List(Of TypedValue)
                    ElseIf app Is Nothing Then
                        Throw New Runtime.Exception("eBadDxfSequence")
                    Else
                        values.Add(tv)
                    End If
                Next
                If app IsNot Nothing Then SetXData(app, values)
            End Set
        End Property

        ''' <summary>Replaces one application's xdata; an application given no values loses its xdata.</summary>
        Private Sub SetXData(app As String, values As List(Of TypedValue))
            If mDatabase IsNot Nothing AndAlso Not mDatabase.RegAppTable.Has(app) Then Throw New Runtime.Exception("eRegappIdNotFound")
            Dim index As Integer = mXData.FindIndex(Function(p) String.Equals(p.Key, app, StringComparison.OrdinalIgnoreCase))
            Dim pair As New KeyValuePair(Of String, TypedValue())(app, values.ToArray())
            If index < 0 Then
                If values.Count > 0 Then mXData.Add(pair)
            ElseIf values.Count > 0 Then
                mXData(index) = pair
            Else
                mXData.RemoveAt(index)
            End If
        End Sub

        Public Function GetXDataForApplication(applicationName As String) As ResultBuffer
            For Each pair In mXData
                If String.Equals(pair.Key, applicationName, StringComparison.OrdinalIgnoreCase) Then
                    Dim rb As New ResultBuffer(New TypedValue(1001, pair.Key))
                    For Each value In pair.Value
                        rb.Add(value)
                    Next
                    Return rb
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>A copy without database, handle or erasure; its xdata is copied.</summary>
        Public Overrides Function Clone() As Object
            Dim copy As DBObject = CopyState()
            copy.mDatabase = Nothing
            copy.mHandle = 0
            copy.mErased = False
            Return copy
        End Function

        ''' <summary>Must be called before every change: refuses a database object not open for write, and records the change.</summary>
        Friend Sub AssertWrite()
            If mDatabase Is Nothing Then Return
            Dim tr As Transaction = mDatabase.TopTransaction
            If tr Is Nothing OrElse Not mDatabase.Transactions.Exists(Function(t) t.WriteOpen.Contains(Me)) Then
                Throw New Runtime.Exception("eNotOpenForWrite")
            End If
            tr.RecordChange(Me)
        End Sub

        ''' <summary>A copy of the whole state; lists are copied, not shared.</summary>
        Friend Function CopyState() As DBObject
            Dim copy As DBObject = DirectCast(MemberwiseClone(), DBObject)
            copy.mXData = New List(Of KeyValuePair(Of String, TypedValue()))(mXData)
            copy.CopyLists()
            Return copy
        End Function

        ''' <summary>Replaces the lists a subclass holds with copies of them.</summary>
        Protected Friend Overridable Sub CopyLists()
        End Sub

        ''' <summary>Puts back the state kept by CopyState (for an aborted transaction).</summary>
        Friend Sub RestoreFrom(snapshot As DBObject)
            Dim t As Type = [GetType]()
            While t IsNot GetType(Object)
                For Each f In t.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                    f.SetValue(Me, f.GetValue(snapshot))
                Next
                t = t.BaseType
            End While
        End Sub

        ''' <summary>The DXF name, as selection filters use it.</summary>
        Friend Overridable ReadOnly Property DxfName As String
            Get
                ' This is the class name in capitals. So a class whose AutoCAD DXF name differs,
                ' such as Polyline, which AutoCAD filters as LWPOLYLINE, matches a filter only if
                ' it overrides this.
                Return [GetType]().Name.ToUpperInvariant()
            End Get
        End Property

        Friend Shared Function Num(value As Double) As String
            Return Math.Round(value, 4).ToString(CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function Pt(p As Point3d) As String
            If Math.Abs(p.Z) < 0.00005 Then Return "(" & Num(p.X) & "," & Num(p.Y) & ")"
            Return "(" & Num(p.X) & "," & Num(p.Y) & "," & Num(p.Z) & ")"
        End Function
    End Class

    Public Class Entity
        Inherits DBObject

        Private mLayer As String = "0"
        Private mColorIndex As Integer = 256
        Friend mOwner As BlockTableRecord

        ''' <summary>The block table record that holds the entity; Null before it is appended.</summary>
        Public ReadOnly Property OwnerId As ObjectId
            Get
                Return If(mOwner Is Nothing, ObjectId.Null, mOwner.Id)
            End Get
        End Property

        ''' <summary>Checked against the layer table of the entity's database, or of the working one before it has its own.</summary>
        Public Property Layer As String
            Get
                Return mLayer
            End Get
            Set(value As String)
                Dim db As Database = If(Database, HostApplicationServices.WorkingDatabase)
                If db IsNot Nothing AndAlso Not db.LayerTable.Has(value) Then Throw New Runtime.Exception("eKeyNotFound")
                AssertWrite()
                mLayer = value
            End Set
        End Property

        Public Property ColorIndex As Integer
            Get
                Return mColorIndex
            End Get
            Set(value As Integer)
                AssertWrite()
                mColorIndex = value
            End Set
        End Property

        Public ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim ext As New Extents3d
                For Each p In ExtentPoints()
                    ext.AddPoint(p)
                Next
                If ext.IsEmpty Then Throw New Runtime.Exception("eNullExtents")
                Return ext
            End Get
        End Property

        ''' <summary>Points whose bounding box is the entity's extents.</summary>
        Friend Overridable Function ExtentPoints() As IEnumerable(Of Point3d)
            ' This gives no points, so GeometricExtents throws eNullExtents for any entity type
            ' that keeps this body. AutoCAD gives extents for every entity that has geometry.
            Return New Point3d() {}
        End Function

        Public Sub TransformBy(transform As Matrix3d)
            AssertWrite()
            SubTransformBy(transform)
        End Sub

        Friend Overridable Sub SubTransformBy(transform As Matrix3d)
            ' An entity type that does not override this cannot be moved, rotated or scaled here,
            ' unlike in AutoCAD. TransformBy throws eNotApplicable, but only after AssertWrite has
            ' already recorded the change.
            Throw New Runtime.Exception("eNotApplicable")
        End Sub

        ''' <summary>Goes through the explode overrules first; the default is the entity's own explode.</summary>
        Public Sub Explode(entitySet As DBObjectCollection)
            Dim chain As List(Of TransformOverrule) = Overrule.Chain(Of TransformOverrule)(Me)
            If chain.Count > 0 Then chain(0).Explode(Me, entitySet) Else SubExplode(entitySet)
        End Sub

        Friend Overridable Sub SubExplode(entitySet As DBObjectCollection)
            Throw New Runtime.Exception("eCannotExplode")
        End Sub

        ''' <summary>Distance from p to the entity's geometry, for picking.</summary>
        Friend Overridable Function DistanceTo(p As Point3d) As Double
            Return Double.MaxValue
        End Function

        ''' <summary>One line describing the geometry and text, without type and layer.</summary>
        Friend Overridable Function Describe() As String
            Return ""
        End Function

        Friend Overrides Sub SubWorldDraw(wd As WorldDraw)
            ' No graphics are drawn here, unlike AutoCAD. The entity only adds one text line made
            ' of its DXF name, its layer in brackets and its description. For example, a line on
            ' layer 0 gives "LINE [0] " followed by its Describe text.
            wd.Lines.Add(DxfName & " [" & mLayer & "] " & Describe())
        End Sub
    End Class

    Public MustInherit Class Curve
        Inherits Entity

        Public MustOverride ReadOnly Property StartPoint As Point3d
        Public MustOverride ReadOnly Property EndPoint As Point3d
        Public MustOverride Function GetClosestPointTo(givenPoint As Point3d, extend As Boolean) As Point3d
        Public MustOverride Function GetDistAtPoint(point As Point3d) As Double

        Friend Overrides Function DistanceTo(p As Point3d) As Double
            Return GetClosestPointTo(p, False).DistanceTo(p)
        End Function
    End Class

    Public Structure TypedValue
        Public ReadOnly Property TypeCode As Short
        Public ReadOnly Property Value As Object

        Public Sub New(typeCode As Integer, value As Object)
            _TypeCode = CShort(typeCode)
            _Value = value
        End Sub
    End Structure

    Public Class ResultBuffer
        Inherits DisposableWrapper

        Private ReadOnly mValues As New List(Of TypedValue)

        Public Sub New(ParamArray values As TypedValue())
            mValues.AddRange(values)
        End Sub

        Public Sub Add(value As TypedValue)
            mValues.Add(value)
        End Sub

        Public Function AsArray() As TypedValue()
            Return mValues.ToArray()
        End Function
    End Class

    ''' <summary>The list behind DBObjectCollection and ObjectIdCollection, enumerated by index, so items added during a For Each are visited too.</summary>
    Public MustInherit Class IndexedCollection(Of T)
        Inherits RXObject
        Implements IEnumerable

        Protected ReadOnly mItems As New List(Of T)

        Public Function Add(value As T) As Integer
            mItems.Add(value)
            Return mItems.Count - 1
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Public Sub Clear()
            mItems.Clear()
        End Sub

        Public Function GetEnumerator() As ListEnumerator(Of T)
            Return New ListEnumerator(Of T)(mItems)
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class DBObjectCollection
        Inherits IndexedCollection(Of DBObject)

        Default Public ReadOnly Property Item(index As Integer) As DBObject
            Get
                Return mItems(index)
            End Get
        End Property

        ''' <summary>Disposes the items too.</summary>
        Protected Overrides Sub OnDispose()
            For Each obj In mItems
                obj.Dispose()
            Next
        End Sub
    End Class

    ''' <summary>Enumerated by index, so ids added during a For Each are visited too.</summary>
    Public Class ObjectIdCollection
        Inherits IndexedCollection(Of ObjectId)

        Public Function Contains(value As ObjectId) As Boolean
            Return mItems.Contains(value)
        End Function
    End Class

    ''' <summary>Enumerates a list by index, so items added during a For Each are visited too.</summary>
    Public Class ListEnumerator(Of T)
        Implements IEnumerator

        Private ReadOnly mItems As List(Of T)
        Private mIndex As Integer = -1

        Friend Sub New(items As List(Of T))
            mItems = items
        End Sub

        Public ReadOnly Property Current As T
            Get
                Return mItems(mIndex)
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            mIndex += 1
            Return mIndex < mItems.Count
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            mIndex = -1
        End Sub
    End Class

    ''' <summary>A box; a new one is empty, and the first AddExtents or AddPoint replaces it.</summary>
    Public Structure Extents3d
        Private mNotEmpty As Boolean
        Private mMin, mMax As Point3d

        Public ReadOnly Property MinPoint As Point3d
            Get
                Return mMin
            End Get
        End Property

        Public ReadOnly Property MaxPoint As Point3d
            Get
                Return mMax
            End Get
        End Property

        Friend ReadOnly Property IsEmpty As Boolean
            Get
                Return Not mNotEmpty
            End Get
        End Property

        Public Sub AddExtents(src As Extents3d)
            If src.IsEmpty Then Return
            AddPoint(src.mMin)
            AddPoint(src.mMax)
        End Sub

        Friend Sub AddPoint(p As Point3d)
            If Not mNotEmpty Then
                mMin = p : mMax = p : mNotEmpty = True
            Else
                mMin = New Point3d(Math.Min(mMin.X, p.X), Math.Min(mMin.Y, p.Y), Math.Min(mMin.Z, p.Z))
                mMax = New Point3d(Math.Max(mMax.X, p.X), Math.Max(mMax.Y, p.Y), Math.Max(mMax.Z, p.Z))
            End If
        End Sub
    End Structure

    Public Enum UnitsValue
        Undefined = 0
        Inches = 1
        Feet = 2
        Millimeters = 4
        Centimeters = 5
        Meters = 6
    End Enum

    Public Class UnitsConverter
        ''' <summary>The factor that turns a length in one unit into the other.</summary>
        Public Shared Function GetConversionFactor(from As UnitsValue, [to] As UnitsValue) As Double
            Return MetersPer(from) / MetersPer([to])
        End Function

        Private Shared Function MetersPer(unit As UnitsValue) As Double
            Select Case unit
                Case UnitsValue.Inches : Return 0.0254
                Case UnitsValue.Feet : Return 0.3048
                Case UnitsValue.Millimeters : Return 0.001
                Case UnitsValue.Centimeters : Return 0.01
                ' Every unit without a case of its own counts as one meter, Undefined among them.
                ' So Undefined to Millimeters gives 1 / 0.001 = 1000. AutoCAD's UnitsValue names
                ' far more units than the five handled here.
                Case Else : Return 1
            End Select
        End Function
    End Class

    Public Enum LineWeight
        ByLineWeightDefault = -3
    End Enum

    Public Enum ObjectSnapModes
        ModeEnd = 1
    End Enum

    Public Enum AnnotativeStates
        [False] = 1
        [True] = 2
    End Enum

End Namespace
