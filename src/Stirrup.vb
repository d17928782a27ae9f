Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' A closed stirrup fitted inside a rectangular concrete outline, with both hook ends at the corner
''' chosen by HookMark. When the geometry can't hold the bends, Rebar is Nothing and IsValid is
''' False.
''' </summary>
Public Class Stirrup

#Region "Private fields"

    ''' <summary>A value indicating if this rebar is a valid one.</summary>
    Private mIsValid As Boolean

    ''' <summary>The Rebar part of this Stirrup.</summary>
    Private mRebar As Rebar

    ''' <summary>The Database to which this Stirrup belongs.</summary>
    Private mDatabase As Database

    ''' <summary>The diameter of the rebar that make up this stirrup.</summary>
    Private mDiameter_ud As Double

    ''' <summary>The cover of the stirrup.</summary>
    Private mCover_ud As Double

    ''' <summary>The first corner of the concrete section (outline) which this stirrup stands in.</summary>
    Private mConcreteCorner1 As Point3d

    ''' <summary>The second corner of the concrete section (outline) which this stirrup stands in.</summary>
    Private mConcreteCorner2 As Point3d

    ''' <summary>The direction for the stirrup that determines the X axis.</summary>
    Private mXDirection As Vector3d

    ''' <summary>The value indicating if the Rebar is overruling.</summary>
    Private mIsOverruling As Boolean

    ''' <summary>The current Modality.</summary>
    Private mModality As Rebar.Modality

    ''' <summary>The current scale of the Rebar.</summary>
    Private mScale As Double

    ''' <summary>Specifies if the rebar has to hide.</summary>
    Private mHideData As HideData

    ''' <summary>The placement of the hook of the stirrup in relation of its concrete outline.</summary>
    Private mHookMark As HookMark

    ''' <summary>The length of the hook of the stirup.</summary>
    Private mHookLength_ud As Double

#End Region

#Region "Public nested types"

    ''' <summary>Specifies the placement of the hook in relation of the concrete outline.</summary>
    Public Enum HookMark
        TopLeft
        TopRight
        BottomLeft
        BottomRight
    End Enum

#End Region

#Region "Public properties"

    ''' <summary>Gets a boolean value indicating if this Stirrup is a valid one.</summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            Return mIsValid
        End Get
    End Property

    ''' <summary>Gets the Rebar part of this Stirrup.</summary>
    Public ReadOnly Property Rebar As Rebar
        Get
            Return mRebar
        End Get
    End Property

    ''' <summary>Gets the current Database.</summary>
    Public ReadOnly Property Database As Database
        Get
            Return mDatabase
        End Get
    End Property

    ''' <summary>Gets the diameter of the rebar that make up this stirrup.</summary>
    Public ReadOnly Property Diameter_ud As Double
        Get
            Return mDiameter_ud
        End Get
    End Property

    ''' <summary>Gets the cover of the stirrup.</summary>
    Public ReadOnly Property Cover_ud As Double
        Get
            Return mCover_ud
        End Get
    End Property

    ''' <summary>Gets the first corner of the concrete section (outline) which this stirrup stands in.</summary>
    Public ReadOnly Property ConcreteCorner1 As Point3d
        Get
            Return mConcreteCorner1
        End Get
    End Property

    ''' <summary>Gets the second corner of the concrete section (outline) which this stirrup stands in.</summary>
    Public ReadOnly Property ConcreteCorner2 As Point3d
        Get
            Return mConcreteCorner2
        End Get
    End Property

    ''' <summary>Gets the direction for the stirrup that determines the X axis.</summary>
    Public ReadOnly Property XDirection As Vector3d
        Get
            Return mXDirection
        End Get
    End Property

    ''' <summary>Gets a value indicating if the Rebar is overruling.</summary>
    Public ReadOnly Property IsOverruling As Boolean
        Get
            Return mIsOverruling
        End Get
    End Property

    ''' <summary>Gets the Modality.</summary>
    Public ReadOnly Property Modality As Rebar.Modality
        Get
            Return mModality
        End Get
    End Property

    ''' <summary>Gets the scale of the Rebar.</summary>
    Public ReadOnly Property Scale As Double
        Get
            Return mScale
        End Get
    End Property

    ''' <summary>Specifies if the rebar has to hide.</summary>
    Public ReadOnly Property HideData As HideData
        Get
            Return mHideData
        End Get
    End Property

    ''' <summary>Gets the placement of the hook of the stirrup in relation of its concrete outline.</summary>
    Public ReadOnly Property HookPlacement As HookMark
        Get
            Return mHookMark
        End Get
    End Property

    ''' <summary>Gets the length of the hook of the stirup.</summary>
    Public ReadOnly Property HookLength_ud As Double
        Get
            Return mHookLength_ud
        End Get
    End Property

#End Region

#Region "Constructor, destructor, creator"

    ''' <summary>Creates a new Stirrup.</summary>
    Public Sub New(database As Database, diameter_ud As Double, cover_ud As Double, concreteCorner1 As Point3d, concreteCorner2 As Point3d,
                   xDirection As Vector3d, isOverruling As Boolean, modality As Rebar.Modality, scale As Double, hideData As HideData, hookMark As HookMark,
                   hookLength_ud As Double)

        ' Permette di costruire da comando il trasversale quando ancora fai diameter_ud = 0
        If diameter_ud = 0 Then diameter_ud = 1


        ' AGGIUNTO 01/04/2014

        If xDirection.Length = 0 Then xDirection = Vector3d.XAxis
        ' The outline is measured in a frame whose X axis is xDirection, so it must be a unit
        ' vector.
        xDirection = xDirection.GetNormal

        ' Assign the properties
        mDatabase = database
        mDiameter_ud = diameter_ud
        mCover_ud = cover_ud
        mConcreteCorner1 = concreteCorner1
        mConcreteCorner2 = concreteCorner2
        mXDirection = xDirection
        mIsOverruling = isOverruling
        mModality = modality
        mScale = scale
        mHideData = hideData
        mHookMark = hookMark
        mHookLength_ud = hookLength_ud

        ' Calculate the characteristic dimensions and places of the stirrup
        Dim h, l, m As Double
        Dim stirrupOrigin As Point3d
        Dim stirrupReferenceXAxis As Vector3d
        Dim concreteCorner1_WCSaligned, concreteCorner2_WCSaligned As Point3d
        Dim stirrupHeight_ud, stirrupWidth_ud, sideAcrossAxis_ud As Double
        Dim sideAlongAxis_ud As Double

        Dim vy As Vector3d
        Dim t As Matrix3d
        Dim ti As Matrix3d

        vy = xDirection.GetPerpendicularVector
        ' t maps the world axes onto (xDirection, vy, Z). Its inverse brings the corners into that
        ' frame, where the outline is an axis-aligned box.
        t = Matrix3d.AlignCoordinateSystem(Point3d.Origin, Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis,
                                           Point3d.Origin, xDirection, vy, Vector3d.ZAxis)
        ti = t.Inverse
        concreteCorner1_WCSaligned = concreteCorner1.TransformBy(ti)
        concreteCorner2_WCSaligned = concreteCorner2.TransformBy(ti)
        Dim outlineXmin, outlineYmin As Double
        Dim outlineXmax, outlineYmax As Double

        ' Min and max make the result independent of which corners were picked and in which order.
        outlineXmin = Math.Min(concreteCorner1_WCSaligned.X, concreteCorner2_WCSaligned.X)
        outlineYmin = Math.Min(concreteCorner1_WCSaligned.Y, concreteCorner2_WCSaligned.Y)
        outlineXmax = Math.Max(concreteCorner1_WCSaligned.X, concreteCorner2_WCSaligned.X)
        outlineYmax = Math.Max(concreteCorner1_WCSaligned.Y, concreteCorner2_WCSaligned.Y)

        ' m places the bar centreline at the cover plus half a diameter from the concrete face.
        ' For a 300 by 500 outline with cover 30 and diameter 10: m = 35, width = 230, height =
        ' 430.
        m = cover_ud + 0.5 * diameter_ud
        l = outlineXmax - outlineXmin
        h = outlineYmax - outlineYmin

        stirrupWidth_ud = l - (2 * cover_ud) - diameter_ud
        stirrupHeight_ud = h - (2 * cover_ud) - diameter_ud

        ' Each case puts the origin at the inner corner of the hook and picks the axis for the
        ' first side. sideAlongAxis_ud holds the side running along that axis and
        ' sideAcrossAxis_ud holds the other side; GetRebar receives them as width and height. An
        ' unlisted HookMark leaves all four values at their defaults.
        Select Case hookMark
            Case HookMark.TopLeft
                stirrupOrigin = New Point3d(outlineXmin + m, outlineYmax - m, 0)
                stirrupReferenceXAxis = Vector3d.XAxis
                sideAlongAxis_ud = stirrupWidth_ud
                sideAcrossAxis_ud = stirrupHeight_ud
            Case HookMark.TopRight
                stirrupOrigin = New Point3d(outlineXmax - m, outlineYmax - m, 0)
                stirrupReferenceXAxis = -Vector3d.YAxis
                sideAlongAxis_ud = stirrupHeight_ud
                sideAcrossAxis_ud = stirrupWidth_ud
            Case HookMark.BottomLeft
                stirrupOrigin = New Point3d(outlineXmin + m, outlineYmin + m, 0)
                stirrupReferenceXAxis = Vector3d.YAxis
                sideAlongAxis_ud = stirrupHeight_ud
                sideAcrossAxis_ud = stirrupWidth_ud
            Case HookMark.BottomRight
                stirrupOrigin = New Point3d(outlineXmax - m, outlineYmin + m, 0)
                stirrupReferenceXAxis = -Vector3d.XAxis
                sideAlongAxis_ud = stirrupWidth_ud
                sideAcrossAxis_ud = stirrupHeight_ud
        End Select

        ' Trasforma lo stirrup rispetto al sistema di collocamento
        Dim so As Point3d
        Dim sx As Vector3d
        ' Origin and axis go back to world coordinates. The side lengths do not depend on the
        ' frame.
        so = stirrupOrigin.TransformBy(t)
        sx = stirrupReferenceXAxis.TransformBy(t)

        ' Create the Rebar object
        mRebar = GetRebar(so, sx, sideAlongAxis_ud, sideAcrossAxis_ud, hookLength_ud)

        ' When the rebar is Nothing, DrawMe and EraseMe do nothing.
        Me.mIsValid = mRebar IsNot Nothing

    End Sub

    ''' <summary>Draws this Stirrup.</summary>
    ''' <param name="blockTableRecordName">The name of the BlockTableRecord to draw to.</param>
    Public Overloads Sub DrawMe(blockTableRecordName As String)
        If Me.IsValid Then Me.Rebar.DrawMe(blockTableRecordName)
    End Sub

    ''' <summary>Draws this Stirrup.</summary>
    Public Overloads Sub DrawMe()
        If Me.IsValid Then Me.Rebar.DrawMe()
    End Sub

    ''' <summary>Erases this Stirrup.</summary>
    Public Sub EraseMe()
        If Me.IsValid Then Me.Rebar.EraseMe()
    End Sub

#End Region

#Region "Private methods"

    ''' <summary>Gets the Rebar of the stirrup.</summary>
    ''' <param name="stirrupOrigin">The origin point of the stirrup.</param>
    ''' <param name="stirrupReferenceXAxis">The reference X axis of the stirrup.</param>
    ''' <param name="stirrupWidth_ud">The width of the stirrup.</param>
    ''' <param name="stirrupHeight_ud">The height of the stirrup.</param>
    ''' <param name="stirrupHookLength_ud">The length of the hook of the stirrup.</param>
    ''' <returns>Returns the Rebar of the stirrup.</returns>
    Private Function GetRebar(stirrupOrigin As Point3d, stirrupReferenceXAxis As Vector3d, stirrupWidth_ud As Double, stirrupHeight_ud As Double,
                              stirrupHookLength_ud As Double) As Rebar

        ' Get the bending radius
        Dim bendingRadius_ud As Double = Options.Current.Rebar.BendingRadius_ud(Me.Diameter_ud)
        ' Each side needs room for two bends, so with a zero radius, or a side no longer than 2r,
        ' the stirrup is not built.
        If bendingRadius_ud = 0 Or stirrupWidth_ud <= 2 * bendingRadius_ud Or
            stirrupHeight_ud <= 2 * bendingRadius_ud Then Return Nothing

        ' Be sure the dimension values are positive 
        stirrupWidth_ud = Math.Abs(stirrupWidth_ud)
        stirrupHeight_ud = Math.Abs(stirrupHeight_ud)
        stirrupHookLength_ud = Math.Abs(stirrupHookLength_ud)
        bendingRadius_ud = Math.Abs(bendingRadius_ud)

        ' Make sure the hook length is more than the bending radius
        If stirrupHookLength_ud < bendingRadius_ud Then stirrupHookLength_ud = 2 * bendingRadius_ud

        ' Verify we set a default reference X axis and that it's a unit vector
        If stirrupReferenceXAxis.Length = 0 Then stirrupReferenceXAxis = Vector3d.XAxis
        stirrupReferenceXAxis = stirrupReferenceXAxis.GetNormal

        ' Local variables
        Dim vx As Vector3d
        Dim vy As Vector3d

        ' Create the Points and Vectors needed
        vx = stirrupReferenceXAxis
        ' The sides run along vx, then -vy, then -vx. The HookMark cases rely on -vy pointing into
        ' the outline from the origin.
        vy = vx.GetPerpendicularVector


        Dim hookDirection As Vector3d
        ' A unit diagonal at 45° between vx and -vy, pointing into the stirrup. Both hook legs run
        ' parallel to it.
        hookDirection = (1 / Math.Sqrt(2)) * (vx - vy)

        ' Stirrup origin and the arc point at its left side
        Dim p0 As Point3d
        ' Centre of the corner bend, r in from both sides. For r = 20 it lies about 28.3 from the
        ' origin along the diagonal.
        p0 = stirrupOrigin + (bendingRadius_ud * (vx - vy))


        ' Hook line
        Dim p1 As Point3d
        Dim p7 As Point3d
        ' The two hook ends lie r either side of the diagonal and (hook length − r) along it, so
        ' the legs are 2r apart.
        p1 = p0 - bendingRadius_ud * hookDirection.GetPerpendicularVector + (stirrupHookLength_ud - bendingRadius_ud) * hookDirection
        p7 = p0 + bendingRadius_ud * hookDirection.GetPerpendicularVector + (stirrupHookLength_ud - bendingRadius_ud) * hookDirection

        ' First bend
        Dim hookLine As Line2d
        Dim stirrupWidthLine As Line2d
        hookLine = New Line2d(Utility.To2d(p1), Utility.To2d(hookDirection))
        stirrupWidthLine = New Line2d(Utility.To2d(stirrupOrigin), Utility.To2d(vx))
        Dim p2 As Point3d
        ' The hook legs are at 45° to both sides, so neither line is parallel to the side it
        ' meets, and IntersectWith returns a point for index 0.
        p2 = Utility.To3d((hookLine.IntersectWith(stirrupWidthLine))(0))

        ' Stirrup other points
        Dim p3 As Point3d
        Dim p4 As Point3d
        Dim p5 As Point3d
        ' p3, p4 and p5 are the other three corners of the width by height rectangle.
        p3 = stirrupOrigin + stirrupWidth_ud * (vx)
        p4 = p3 + stirrupHeight_ud * (-vy)
        p5 = p4 + stirrupWidth_ud * (-vx)

        ' Last bend
        Dim stirrupHeightLine As Line2d
        Dim hook2Line As Line2d
        hook2Line = New Line2d(Utility.To2d(p7), Utility.To2d(hookDirection))
        stirrupHeightLine = New Line2d(Utility.To2d(stirrupOrigin), Utility.To2d(vy))
        Dim p6 As Point3d
        p6 = Utility.To3d((stirrupHeightLine.IntersectWith(hook2Line))(0))

        ' Create the rebar
        Dim r As Rebar
        ' The bar path is p1, p2, then the nodes in this order: one hook, around the four sides,
        ' then the other hook. Reordering the nodes changes the shape.
        r = New Rebar(Me.Database, New StraightSection(p1, p2), Me.XDirection, Me.Diameter_ud, Me.IsOverruling,
                      Me.Modality, Me.Scale, Me.HideData)
        r.IncludeLocalDimensions = Options.Current.Rebar.IncludeLocalDimensions
        r.BuildMe(New NodeInput(p3))
        r.BuildMe(New NodeInput(p4))
        r.BuildMe(New NodeInput(p5))
        r.BuildMe(New NodeInput(p6))
        r.BuildMe(New NodeInput(p7))

        Return r

    End Function

#End Region

End Class
