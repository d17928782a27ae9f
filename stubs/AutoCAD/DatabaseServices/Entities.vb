' Stand-in for AutoCAD: the entity types the plug-in creates or reads.
' Texts have no font here; their extents follow one simple rule: each character is as wide as the
' text height times the width factor, and the text is as high as its height.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>
    ''' Imitates AutoCAD's lines, lightweight polylines, circles, points, texts, attributes, block
    ''' references and dimensions as plain in-memory geometry, with the types overriding shared
    ''' hooks for transforming, extent points, pick distance, DXF name and a short description.
    ''' Polylines work out arc centres, lengths and closest points from their vertex bulges, and
    ''' sample each arc in 64 steps for extents. A block reference builds transformed clones of its
    ''' block's entities each time it is drawn, exploded, measured or picked. Most setters call
    ''' AssertWrite before changing state.
    ''' </summary>
    Public Class Line
        Inherits Curve

        Private mStart, mEnd As Point3d

        Public Sub New(startPoint As Point3d, endPoint As Point3d)
            mStart = startPoint
            mEnd = endPoint
        End Sub

        Public Overrides ReadOnly Property StartPoint As Point3d
            Get
                Return mStart
            End Get
        End Property

        Public Overrides ReadOnly Property EndPoint As Point3d
            Get
                Return mEnd
            End Get
        End Property

        Public Overrides Function GetClosestPointTo(givenPoint As Point3d, extend As Boolean) As Point3d
            Return ClosestOnSegment(mStart, mEnd, givenPoint, extend)
        End Function

        Public Overrides Function GetDistAtPoint(point As Point3d) As Double
            Return mStart.DistanceTo(GetClosestPointTo(point, False))
        End Function

        Friend Shared Function ClosestOnSegment(a As Point3d, b As Point3d, p As Point3d, extend As Boolean) As Point3d
            Dim d As Vector3d = a.GetVectorTo(b)
            If d.Length = 0 Then Return a
            Dim t As Double = a.GetVectorTo(p).DotProduct(d) / d.DotProduct(d)
            If Not extend Then t = Math.Max(0, Math.Min(1, t))
            Return a + d * t
        End Function

        Friend Overrides Sub SubTransformBy(transform As Matrix3d)
            mStart = mStart.TransformBy(transform)
            mEnd = mEnd.TransformBy(transform)
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return {mStart, mEnd}
        End Function

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "LINE"
            End Get
        End Property

        Friend Overrides Function Describe() As String
            Return Pt(mStart) & " - " & Pt(mEnd)
        End Function
    End Class

    ''' <summary>A lightweight polyline in the XY plane; a bulge is tan(sweep / 4), positive counter-clockwise.</summary>
    Public Class Polyline
        Inherits Curve

        Private Structure Vertex
            Public Point As Point2d
            Public Bulge As Double
            Public StartWidth As Double
            Public EndWidth As Double
        End Structure

        Private mVertices As New List(Of Vertex)
        Private mClosed As Boolean

        Public Sub New()
        End Sub

        Public Sub New(vertices As Integer)
        End Sub

        Protected Friend Overrides Sub CopyLists()
            mVertices = New List(Of Vertex)(mVertices)
        End Sub

        Public Property Closed As Boolean
            Get
                Return mClosed
            End Get
            Set(value As Boolean)
                AssertWrite()
                mClosed = value
            End Set
        End Property

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return mVertices.Count
            End Get
        End Property

        ''' <summary>An index equal to NumberOfVertices appends.</summary>
        Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            If index < 0 OrElse index > mVertices.Count Then Throw New Runtime.Exception("eInvalidIndex")
            AssertWrite()
            mVertices.Insert(index, New Vertex With {.Point = pt, .Bulge = bulge, .StartWidth = startWidth, .EndWidth = endWidth})
        End Sub

        Public Sub RemoveVertexAt(index As Integer)
            If index < 0 OrElse index >= mVertices.Count Then Throw New Runtime.Exception("eInvalidIndex")
            AssertWrite()
            mVertices.RemoveAt(index)
        End Sub

        Public Function GetPoint3dAt(value As Integer) As Point3d
            Dim p As Point2d = VertexAt(value).Point
            Return New Point3d(p.X, p.Y, 0)
        End Function

        Public Function GetBulgeAt(index As Integer) As Double
            Return VertexAt(index).Bulge
        End Function

        Private Function VertexAt(index As Integer) As Vertex
            If index < 0 OrElse index >= mVertices.Count Then Throw New Runtime.Exception("eInvalidIndex")
            Return mVertices(index)
        End Function

        Private ReadOnly Property NumberOfSegments As Integer
            Get
                If mVertices.Count < 2 Then Return 0
                Return If(mClosed, mVertices.Count, mVertices.Count - 1)
            End Get
        End Property

        ''' <summary>The arc of segment index, from its vertex to the next; normal -Z for a clockwise bulge.</summary>
        Public Function GetArcSegmentAt(index As Integer) As CircularArc3d
            Dim b As Double = VertexAt(index).Bulge
            If b = 0 OrElse index >= NumberOfSegments Then Throw New Runtime.Exception("eNotApplicable")
            Dim p1 As Point3d = GetPoint3dAt(index)
            Dim center As Point3d = ArcCenter(index)
            Dim normal As Vector3d = If(b > 0, Vector3d.ZAxis, -Vector3d.ZAxis)
            Return New CircularArc3d(center, normal, center.GetVectorTo(p1).GetNormal(), center.DistanceTo(p1), 0, 4 * Math.Atan(Math.Abs(b)))
        End Function

        Private Function ArcCenter(index As Integer) As Point3d
            Dim p1 As Point3d = GetPoint3dAt(index)
            Dim p2 As Point3d = GetPoint3dAt((index + 1) Mod mVertices.Count)
            Dim b As Double = mVertices(index).Bulge
            Dim chord As Vector3d = p1.GetVectorTo(p2)
            Dim left As Vector3d = Vector3d.ZAxis.CrossProduct(chord)
            Return p1 + chord * 0.5 + left * ((1 - b * b) / (4 * b))
        End Function

        ''' <summary>Points along segment index, densely enough for distances and extents.</summary>
        Private Function SegmentPoints(index As Integer) As List(Of Point3d)
            Dim p1 As Point3d = GetPoint3dAt(index)
            Dim p2 As Point3d = GetPoint3dAt((index + 1) Mod mVertices.Count)
            Dim b As Double = mVertices(index).Bulge
            Dim pts As New List(Of Point3d) From {p1}
            If b <> 0 Then
                Dim center As Point3d = ArcCenter(index)
                Dim sweep As Double = 4 * Math.Atan(b)
                Dim v As Vector3d = center.GetVectorTo(p1)
                Const steps As Integer = 64
                For k As Integer = 1 To steps - 1
                    pts.Add(center + v.RotateBy(sweep * k / steps, Vector3d.ZAxis))
                Next
            End If
            pts.Add(p2)
            Return pts
        End Function

        Private Function SegmentLength(index As Integer) As Double
            Dim p1 As Point3d = GetPoint3dAt(index)
            Dim p2 As Point3d = GetPoint3dAt((index + 1) Mod mVertices.Count)
            Dim b As Double = mVertices(index).Bulge
            If b = 0 Then Return p1.DistanceTo(p2)
            Return ArcCenter(index).DistanceTo(p1) * 4 * Math.Atan(Math.Abs(b))
        End Function

        ''' <summary>The closest point on segment index and its distance from the segment's start.</summary>
        Private Function ClosestOnSegment(index As Integer, p As Point3d, ByRef along As Double) As Point3d
            Dim p1 As Point3d = GetPoint3dAt(index)
            Dim p2 As Point3d = GetPoint3dAt((index + 1) Mod mVertices.Count)
            Dim b As Double = mVertices(index).Bulge
            If b = 0 Then
                Dim q As Point3d = Line.ClosestOnSegment(p1, p2, p, False)
                along = p1.DistanceTo(q)
                Return q
            End If
            Dim center As Point3d = ArcCenter(index)
            Dim radius As Double = center.DistanceTo(p1)
            Dim sweep As Double = 4 * Math.Atan(b)
            Dim normal As Vector3d = If(sweep > 0, Vector3d.ZAxis, -Vector3d.ZAxis)
            Dim toP As New Vector3d(p.X - center.X, p.Y - center.Y, 0)
            Dim angle As Double = If(toP.Length = 0, 0, center.GetVectorTo(p1).GetAngleTo(toP, normal))
            If angle <= Math.Abs(sweep) Then
                along = radius * angle
                Return center + center.GetVectorTo(p1).RotateBy(angle * Math.Sign(sweep), Vector3d.ZAxis)
            End If
            If p.DistanceTo(p1) <= p.DistanceTo(p2) Then
                along = 0
                Return p1
            End If
            along = radius * Math.Abs(sweep)
            Return p2
        End Function

        Public ReadOnly Property Length As Double
            Get
                Dim total As Double = 0
                For i As Integer = 0 To NumberOfSegments - 1
                    total += SegmentLength(i)
                Next
                Return total
            End Get
        End Property

        Public Overrides ReadOnly Property StartPoint As Point3d
            Get
                Return GetPoint3dAt(0)
            End Get
        End Property

        Public Overrides ReadOnly Property EndPoint As Point3d
            Get
                Return If(mClosed, GetPoint3dAt(0), GetPoint3dAt(mVertices.Count - 1))
            End Get
        End Property

        Public Overrides Function GetClosestPointTo(givenPoint As Point3d, extend As Boolean) As Point3d
            Dim dist As Double
            Return Closest(givenPoint, dist)
        End Function

        Public Overrides Function GetDistAtPoint(point As Point3d) As Double
            Dim dist As Double
            Closest(point, dist)
            Return dist
        End Function

        Private Function Closest(p As Point3d, ByRef distAlong As Double) As Point3d
            If mVertices.Count = 1 Then Return GetPoint3dAt(0)
            Dim best As Point3d = GetPoint3dAt(0)
            Dim bestDistance As Double = Double.MaxValue
            Dim before As Double = 0
            For i As Integer = 0 To NumberOfSegments - 1
                Dim along As Double
                Dim q As Point3d = ClosestOnSegment(i, p, along)
                If q.DistanceTo(p) < bestDistance Then
                    bestDistance = q.DistanceTo(p)
                    best = q
                    distAlong = before + along
                End If
                before += SegmentLength(i)
            Next
            Return best
        End Function

        Friend Overrides Sub SubTransformBy(transform As Matrix3d)
            Dim x As Vector3d = Vector3d.XAxis.TransformBy(transform)
            Dim mirrored As Boolean = x.CrossProduct(Vector3d.YAxis.TransformBy(transform)).Z < 0
            For i As Integer = 0 To mVertices.Count - 1
                Dim v As Vertex = mVertices(i)
                Dim p As Point3d = GetPoint3dAt(i).TransformBy(transform)
                v.Point = New Point2d(p.X, p.Y)
                If mirrored Then v.Bulge = -v.Bulge
                v.StartWidth *= x.Length
                v.EndWidth *= x.Length
                mVertices(i) = v
            Next
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Dim pts As New List(Of Point3d)
            If mVertices.Count = 1 Then pts.Add(GetPoint3dAt(0))
            For i As Integer = 0 To NumberOfSegments - 1
                pts.AddRange(SegmentPoints(i))
            Next
            Return pts
        End Function

        Friend Overrides Function DistanceTo(p As Point3d) As Double
            If mVertices.Count = 0 Then Return Double.MaxValue
            Return GetClosestPointTo(p, False).DistanceTo(p)
        End Function

        ''' <summary>Straight segments explode into lines; arcs have no entity in this host.</summary>
        Friend Overrides Sub SubExplode(entitySet As DBObjectCollection)
            For i As Integer = 0 To NumberOfSegments - 1
                ' Unlike AutoCAD, which explodes a bulged segment into an Arc entity, this stub
                ' throws NotSupportedException as soon as it meets any arc segment.
                If mVertices(i).Bulge <> 0 Then Throw New NotSupportedException("Polyline.Explode of an arc segment")
                entitySet.Add(New Line(GetPoint3dAt(i), GetPoint3dAt((i + 1) Mod mVertices.Count)) With {.Layer = Layer})
            Next
        End Sub

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "LWPOLYLINE"
            End Get
        End Property

        Friend Overrides Function Describe() As String
            Dim parts As New List(Of String)
            If mClosed Then parts.Add("closed")
            For Each v In mVertices
                Dim s As String = Pt(New Point3d(v.Point.X, v.Point.Y, 0))
                If v.Bulge <> 0 Then s &= " b=" & Num(v.Bulge)
                If v.StartWidth <> 0 OrElse v.EndWidth <> 0 Then s &= " w=" & Num(v.StartWidth) & "/" & Num(v.EndWidth)
                parts.Add(s)
            Next
            Return String.Join(" ", parts)
        End Function
    End Class

    Public Class Circle
        Inherits Curve

        Private mCenter As Point3d
        Private mRadius As Double

        ''' <summary>
        ''' The normal argument is ignored in this stub, so every circle lies in a plane parallel to
        ''' XY, unlike AutoCAD, which uses the normal to orient the circle.
        ''' </summary>
        Public Sub New(center As Point3d, normal As Vector3d, radius As Double)
            mCenter = center
            mRadius = radius
        End Sub

        Public Overrides ReadOnly Property StartPoint As Point3d
            Get
                Return mCenter + Vector3d.XAxis * mRadius
            End Get
        End Property

        Public Overrides ReadOnly Property EndPoint As Point3d
            Get
                Return StartPoint
            End Get
        End Property

        Public Overrides Function GetDistAtPoint(point As Point3d) As Double
            Dim angle As Double = Vector3d.XAxis.GetAngleTo(mCenter.GetVectorTo(GetClosestPointTo(point, False)), Vector3d.ZAxis)
            Return angle * mRadius
        End Function

        Public Overrides Function GetClosestPointTo(givenPoint As Point3d, extend As Boolean) As Point3d
            Dim v As Vector3d = mCenter.GetVectorTo(givenPoint)
            If v.Length = 0 Then Return mCenter + Vector3d.XAxis * mRadius
            Return mCenter + v.GetNormal() * mRadius
        End Function

        Friend Overrides Sub SubTransformBy(transform As Matrix3d)
            mRadius *= Vector3d.XAxis.TransformBy(transform).Length
            mCenter = mCenter.TransformBy(transform)
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return {mCenter - New Vector3d(mRadius, mRadius, 0), mCenter + New Vector3d(mRadius, mRadius, 0)}
        End Function

        Friend Overrides Function Describe() As String
            Return "center " & Pt(mCenter) & " r=" & Num(mRadius)
        End Function
    End Class

    Public Class DBPoint
        Inherits Entity

        Private mPosition As Point3d

        Public Sub New(position As Point3d)
            mPosition = position
        End Sub

        Public ReadOnly Property Position As Point3d
            Get
                Return mPosition
            End Get
        End Property

        Friend Overrides Sub SubTransformBy(transform As Matrix3d)
            mPosition = mPosition.TransformBy(transform)
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return {mPosition}
        End Function

        Friend Overrides Function DistanceTo(p As Point3d) As Double
            Return mPosition.DistanceTo(p)
        End Function

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "POINT"
            End Get
        End Property

        Friend Overrides Function Describe() As String
            Return Pt(mPosition)
        End Function
    End Class

    ''' <summary>
    ''' This stub has only three horizontal modes, while AutoCAD's enum also includes TextCenter,
    ''' TextAlign and TextFit; the values that are kept match AutoCAD's numbering.
    ''' </summary>
    Public Enum TextHorizontalMode
        TextLeft = 0
        TextRight = 2
        TextMid = 4
    End Enum

    ''' <summary>
    ''' TextBottom is missing in this stub, unlike AutoCAD; the remaining values keep AutoCAD's
    ''' numbering.
    ''' </summary>
    Public Enum TextVerticalMode
        TextBase = 0
        TextVerticalMid = 2
        TextTop = 3
    End Enum

    ''' <summary>A text; with an alignment other than left/base it is placed from its AlignmentPoint.</summary>
    Public Class DBText
        Inherits Entity

        Private mPosition, mAlignmentPoint As Point3d
        Private mHeight As Double = 0.2
        Private mRotation As Double
        Private mWidthFactor As Double = 1
        Private mTextString As String = ""
        Private mTextStyleId As ObjectId
        Private mHorizontalMode As TextHorizontalMode
        Private mVerticalMode As TextVerticalMode

        Private ReadOnly Property IsAligned As Boolean
            Get
                Return mHorizontalMode <> TextHorizontalMode.TextLeft OrElse mVerticalMode <> TextVerticalMode.TextBase
            End Get
        End Property

        Public Property Position As Point3d
            Get
                If Not IsAligned Then Return mPosition
                Dim dx As Double
                Select Case mHorizontalMode
                    Case TextHorizontalMode.TextRight : dx = Width
                    Case TextHorizontalMode.TextLeft : dx = 0
                    Case Else : dx = Width / 2
                End Select
                Dim dy As Double
                Select Case mVerticalMode
                    Case TextVerticalMode.TextVerticalMid : dy = mHeight / 2
                    Case TextVerticalMode.TextTop : dy = mHeight
                    Case Else : dy = If(mHorizontalMode = TextHorizontalMode.TextMid, mHeight / 2, 0)
                End Select
                Return mAlignmentPoint - New Vector3d(dx, dy, 0).RotateBy(mRotation, Vector3d.ZAxis)
            End Get
            Set(value As Point3d)
                AssertWrite()
                mPosition = value
            End Set
        End Property

        Public Property AlignmentPoint As Point3d
            Get
                Return mAlignmentPoint
            End Get
            Set(value As Point3d)
                AssertWrite()
                mAlignmentPoint = value
            End Set
        End Property

        Public Property HorizontalMode As TextHorizontalMode
            Get
                Return mHorizontalMode
            End Get
            Set(value As TextHorizontalMode)
                AssertWrite()
                mHorizontalMode = value
            End Set
        End Property

        Public Property VerticalMode As TextVerticalMode
            Get
                Return mVerticalMode
            End Get
            Set(value As TextVerticalMode)
                AssertWrite()
                mVerticalMode = value
            End Set
        End Property

        Public Property Height As Double
            Get
                Return mHeight
            End Get
            Set(value As Double)
                AssertWrite()
                mHeight = value
            End Set
        End Property

        Public Property Rotation As Double
            Get
                Return mRotation
            End Get
            Set(value As Double)
                AssertWrite()
                mRotation = value
            End Set
        End Property

        ''' <summary>
        ''' The width factor is read-only in this stub and always stays 1, unlike AutoCAD, where
        ''' DBText.WidthFactor can be set.
        ''' </summary>
        Public ReadOnly Property WidthFactor As Double
            Get
                Return mWidthFactor
            End Get
        End Property

        Public Property TextString As String
            Get
                Return mTextString
            End Get
            Set(value As String)
                AssertWrite()
                mTextString = value
            End Set
        End Property

        Public Property TextStyleId As ObjectId
            Get
                Return mTextStyleId
            End Get
            Set(value As ObjectId)
                AssertWrite()
                mTextStyleId = value
            End Set
        End Property

        Private ReadOnly Property Width As Double
            Get
                Return mTextString.Length * mHeight * mWidthFactor
            End Get
        End Property

        Friend Overrides Sub SubTransformBy(transform As Matrix3d)
            Dim x As Vector3d = New Vector3d(Math.Cos(mRotation), Math.Sin(mRotation), 0).TransformBy(transform)
            mHeight *= x.Length
            mRotation = Vector3d.XAxis.GetAngleTo(x, Vector3d.ZAxis)
            mPosition = mPosition.TransformBy(transform)
            mAlignmentPoint = mAlignmentPoint.TransformBy(transform)
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Dim p As Point3d = Position
            Dim x As Vector3d = New Vector3d(Width, 0, 0).RotateBy(mRotation, Vector3d.ZAxis)
            Dim y As Vector3d = New Vector3d(0, mHeight, 0).RotateBy(mRotation, Vector3d.ZAxis)
            Return {p, p + x, p + y, p + x + y}
        End Function

        Friend Overrides Function DistanceTo(p As Point3d) As Double
            Dim ext As Extents3d = GeometricExtents
            Dim dx As Double = Math.Max(0, Math.Max(ext.MinPoint.X - p.X, p.X - ext.MaxPoint.X))
            Dim dy As Double = Math.Max(0, Math.Max(ext.MinPoint.Y - p.Y, p.Y - ext.MaxPoint.Y))
            Return Math.Sqrt(dx * dx + dy * dy)
        End Function

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "TEXT"
            End Get
        End Property

        Friend Overrides Function Describe() As String
            Return """" & mTextString & """ at " & Pt(Position) & " h=" & Num(mHeight) & If(mRotation = 0, "", " rot=" & Num(mRotation * 180 / Math.PI))
        End Function
    End Class

    Public Class AttributeDefinition
        Inherits DBText

        ''' <summary>
        ''' Setting Tag here skips AssertWrite, unlike AutoCAD, which refuses the change unless the
        ''' definition is open for write.
        ''' </summary>
        Public Property Tag As String = ""

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "ATTDEF"
            End Get
        End Property
    End Class

    Public Class AttributeReference
        Inherits DBText

        Private mTag As String = ""

        Public ReadOnly Property Tag As String
            Get
                Return mTag
            End Get
        End Property

        ''' <summary>Takes the definition's tag, text and placement, moved by the block transform.</summary>
        Public Sub SetAttributeFromBlock(attributeDefinition As AttributeDefinition, blockTransform As Matrix3d)
            AssertWrite()
            mTag = attributeDefinition.Tag
            TextString = attributeDefinition.TextString
            Height = attributeDefinition.Height
            Rotation = attributeDefinition.Rotation
            Position = attributeDefinition.Position
            TransformBy(blockTransform)
        End Sub

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "ATTRIB"
            End Get
        End Property
    End Class

    Public Class AttributeCollection
        Inherits Runtime.RXObject
        Implements IEnumerable

        Private ReadOnly mOwner As BlockReference

        Friend Sub New(owner As BlockReference)
            mOwner = owner
        End Sub

        Public Function AppendAttribute(attributeToAdd As AttributeReference) As ObjectId
            mOwner.AssertWrite()
            mOwner.Database.Register(attributeToAdd)
            mOwner.mAttributes.Add(attributeToAdd)
            Return attributeToAdd.Id
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return mOwner.mAttributes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ObjectId
            Get
                Return mOwner.mAttributes(index).Id
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mOwner.mAttributes.ConvertAll(Function(a) a.Id).GetEnumerator()
        End Function
    End Class

    ''' <summary>An insert of a block; it shows, and explodes into, the block's current entities.</summary>
    Public Class BlockReference
        Inherits Entity

        Private mPosition As Point3d
        Private mBlockTableRecord As ObjectId
        Private mRotation As Double
        Private mScaleFactors As New Scale3d(1, 1, 1)
        Friend mAttributes As New List(Of AttributeReference)

        Public Sub New(position As Point3d, blockTableRecord As ObjectId)
            mPosition = position
            mBlockTableRecord = blockTableRecord
        End Sub

        Protected Friend Overrides Sub CopyLists()
            mAttributes = New List(Of AttributeReference)(mAttributes)
        End Sub

        Public ReadOnly Property Position As Point3d
            Get
                Return mPosition
            End Get
        End Property

        Public ReadOnly Property BlockTableRecord As ObjectId
            Get
                Return mBlockTableRecord
            End Get
        End Property

        Public Property Rotation As Double
            Get
                Return mRotation
            End Get
            Set(value As Double)
                AssertWrite()
                mRotation = value
            End Set
        End Property

        Public Property ScaleFactors As Scale3d
            Get
                Return mScaleFactors
            End Get
            Set(value As Scale3d)
                AssertWrite()
                mScaleFactors = value
            End Set
        End Property

        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Me)
            End Get
        End Property

        ''' <summary>Block coordinates to world: scale, then rotate, then move to the position.</summary>
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                ' Only ScaleFactors.X is applied, as a uniform scale, unlike AutoCAD, which scales
                ' each axis by its own factor; for example, scale factors (2, 3, 1) scale the
                ' block by 2 in every direction here.
                Return Matrix3d.Displacement(Point3d.Origin.GetVectorTo(mPosition)) *
                       Matrix3d.Rotation(mRotation, Vector3d.ZAxis, Point3d.Origin) *
                       Matrix3d.Scaling(mScaleFactors.X, Point3d.Origin)
            End Get
        End Property

        ''' <summary>Copies of the block's entities, placed as this reference shows them.</summary>
        Private Function Placed() As List(Of Entity)
            Dim result As New List(Of Entity)
            If mBlockTableRecord.IsNull Then Return result
            For Each ent In DirectCast(mBlockTableRecord.Target, BlockTableRecord).Entities
                Dim copy As Entity = DirectCast(ent.Clone(), Entity)
                copy.TransformBy(BlockTransform)
                result.Add(copy)
            Next
            Return result
        End Function

        Friend Overrides Sub SubExplode(entitySet As DBObjectCollection)
            For Each ent In Placed()
                entitySet.Add(ent)
            Next
        End Sub

        Friend Overrides Sub SubWorldDraw(wd As WorldDraw)
            For Each ent In Placed()
                ent.WorldDraw(wd)
            Next
            For Each att In mAttributes
                att.WorldDraw(wd)
            Next
        End Sub

        Friend Overrides Sub SubTransformBy(transform As Matrix3d)
            ' Only the rotation and position follow the transform; the scale factors are left
            ' unchanged, unlike AutoCAD, where a scaling transform also scales a block reference's
            ' ScaleFactors.
            Dim x As Vector3d = New Vector3d(Math.Cos(mRotation), Math.Sin(mRotation), 0).TransformBy(transform)
            mRotation = Vector3d.XAxis.GetAngleTo(x, Vector3d.ZAxis)
            mPosition = mPosition.TransformBy(transform)
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Dim pts As New List(Of Point3d)
            For Each ent In Placed()
                pts.AddRange(ent.ExtentPoints())
            Next
            Return pts
        End Function

        Friend Overrides Function DistanceTo(p As Point3d) As Double
            Dim best As Double = Double.MaxValue
            For Each ent In Placed()
                best = Math.Min(best, ent.DistanceTo(p))
            Next
            Return best
        End Function

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "INSERT"
            End Get
        End Property

        Friend Overrides Function Describe() As String
            Dim name As String = If(mBlockTableRecord.IsNull, "", DirectCast(mBlockTableRecord.Target, BlockTableRecord).Name)
            Return """" & name & """ at " & Pt(mPosition) & If(mRotation = 0, "", " rot=" & Num(mRotation * 180 / Math.PI))
        End Function
    End Class

    Public Class Dimension
        Inherits Entity

        Public Overridable ReadOnly Property Measurement As Double
            Get
                ' Every dimension type without its own override measures 0 in this stub, including
                ' RotatedDimension and ArcDimension, unlike AutoCAD, which computes the real
                ' measurement.
                Return 0
            End Get
        End Property

        Friend Overrides ReadOnly Property DxfName As String
            Get
                Return "DIMENSION"
            End Get
        End Property
    End Class

    Public Class RotatedDimension
        Inherits Dimension
    End Class

    Public Class ArcDimension
        Inherits Dimension
    End Class

    ''' <summary>A dimension between two extension-line origins; its measurement is their distance.</summary>
    Public Class AlignedDimension
        Inherits Dimension

        Private mXLine1Point, mXLine2Point, mDimLinePoint As Point3d

        ''' <summary>
        ''' The dimText and dimStyle arguments are dropped in this stub, unlike AutoCAD, which keeps
        ''' them as the dimension's text override and dimension style.
        ''' </summary>
        Public Sub New(xLine1Point As Point3d, xLine2Point As Point3d, dimLinePoint As Point3d, dimText As String, dimStyle As ObjectId)
            mXLine1Point = xLine1Point
            mXLine2Point = xLine2Point
            mDimLinePoint = dimLinePoint
        End Sub

        Public Overrides ReadOnly Property Measurement As Double
            Get
                Return mXLine1Point.DistanceTo(mXLine2Point)
            End Get
        End Property

        Friend Overrides Sub SubTransformBy(transform As Matrix3d)
            mXLine1Point = mXLine1Point.TransformBy(transform)
            mXLine2Point = mXLine2Point.TransformBy(transform)
            mDimLinePoint = mDimLinePoint.TransformBy(transform)
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of Point3d)
            Return {mXLine1Point, mXLine2Point, mDimLinePoint}
        End Function

        ''' <summary>Picked on its dimension line, which runs through the dimension-line point parallel to the origins.</summary>
        Friend Overrides Function DistanceTo(p As Point3d) As Double
            Dim along As Vector3d = mXLine1Point.GetVectorTo(mXLine2Point)
            Dim offset As Vector3d = mDimLinePoint - Line.ClosestOnSegment(mXLine1Point, mXLine2Point, mDimLinePoint, True)
            Return Line.ClosestOnSegment(mXLine1Point + offset, mXLine2Point + offset, p, False).DistanceTo(p)
        End Function

        Friend Overrides Function Describe() As String
            Return Pt(mXLine1Point) & " - " & Pt(mXLine2Point) & " line at " & Pt(mDimLinePoint) & " measurement=" & Num(Measurement)
        End Function
    End Class

End Namespace
