' Builds a crosstie bar that wraps two hooked bars and passes its shape to a Rebar as an ordered
' chain of node inputs. The constructor checks its inputs, then works out bend centers, tangent
' points and hook ends from the two bar centers, the bending radius in Options.Current and each
' hook angle. A failed check leaves IsValid False and no Rebar, so DrawMe does nothing.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class Crosstie

  Public Enum HookAngle
    deg90 = 0
    deg120 = 1
    deg135 = 2
    deg180 = 3
  End Enum

  ''' <summary>
  ''' Converts the enum to radians, so deg135 gives about 2.356. No return type is declared, so the
  ''' constructor casts the result to Double.
  ''' </summary>
  Public Function GetAngle_rad(ByVal hookAngle As HookAngle)
    Dim degangle As Double
    Select Case hookAngle
      Case Crosstie.HookAngle.deg90 : degangle = 90
      Case Crosstie.HookAngle.deg120 : degangle = 120
      Case Crosstie.HookAngle.deg135 : degangle = 135
      Case Crosstie.HookAngle.deg180 : degangle = 180
    End Select
    Return 0.017453292519943295 * degangle   'pi/180
  End Function

  Private mIsvalid As Boolean
  Private mRebar As Rebar


  Protected Friend Sub New(ByVal database As Database,
          ByVal diameter_ud As Double,
        ByVal hookedDiameter1_ud As Double, ByVal hookedDiameter2_ud As Double,
        ByVal centerOfHookedBar1 As Point3d, ByVal centerOfHookedBar2 As Point3d,
        ByVal hookAngle1 As HookAngle, ByVal hookAngle2 As HookAngle,
        ByVal xDirection As Vector3d,
        ByVal isOverruling As Boolean, ByVal modality As Rebar.Modality,
        ByVal scale As Double,
        ByVal hideData As HideData, ByVal hookLength_ud As Double)


    ' Each failed check exits with IsValid False and Rebar left Nothing. Equal centers are
    ' rejected because the zero vector between them has no direction.
    If (diameter_ud <= 0) Then mIsvalid = False : Exit Sub
    If (hookedDiameter1_ud < 0) Then mIsvalid = False : Exit Sub
    If (hookedDiameter2_ud < 0) Then mIsvalid = False : Exit Sub
    If (scale <= 0) Then mIsvalid = False : Exit Sub
    If (centerOfHookedBar1.Equals(centerOfHookedBar2)) Then mIsvalid = False : Exit Sub

    Dim angle1 As Double
    Dim angle2 As Double
    Dim v1u As Vector3d
    Dim v3u As Vector3d
    Dim v4u As Vector3d
    Dim v5u As Vector3d
    Dim v6u As Vector3d
    Dim v7u As Vector3d
    Dim p4 As Point3d
    Dim p1u As Point3d
    Dim p2u As Point3d
    Dim p3u As Point3d
    Dim LongerBarLength As Double

    v1u = centerOfHookedBar1.GetVectorTo(centerOfHookedBar2)
    v4u = v1u.GetNormal
    v3u = v4u.GetPerpendicularVector
    ' Length of the tie centerline across the outer sides of both bars. For example, centers 200
    ' apart, hooked diameters 20 and 16 and a tie of 8 give 200+10+8+8=226.
    LongerBarLength = v1u.Length + 0.5 * hookedDiameter1_ud + 0.5 * hookedDiameter2_ud + diameter_ud
    Dim bendingRadius1_ud As Double
    bendingRadius1_ud = Options.Current.Rebar.BendingRadius_ud(diameter_ud)
    ' The straight run is this length minus two radii, and each hook leg is its length minus one
    ' radius, so both must stay positive.
    If LongerBarLength <= (2 * bendingRadius1_ud) Then mIsvalid = False : Exit Sub
    If hookLength_ud <= (bendingRadius1_ud) Then mIsvalid = False : Exit Sub
    ' Center of the first bend: step back half the hooked bar plus half the tie from the first
    ' center, then one radius forward.
    p4 = centerOfHookedBar1 + (v4u * (-0.5 * hookedDiameter1_ud - 0.5 * diameter_ud + bendingRadius1_ud))
    angle1 = CType(GetAngle_rad(hookAngle1), Double)
    angle2 = CType(GetAngle_rad(hookAngle2), Double)

    ' The hook leg leaves p1u along v4u turned by pi minus the hook angle, so a 180-degree hook
    ' runs parallel to the straight part.
    v5u = -v4u.RotateBy(Math.PI - angle1, Vector3d.ZAxis)
    v6u = v5u.GetPerpendicularVector
    p1u = p4 - v6u * bendingRadius1_ud
    p2u = p1u - v5u * (hookLength_ud - bendingRadius1_ud)


    ' The straight run is offset one radius from the bend centers. p4u lands on the second bend,
    ' because p4c lies LongerBarLength minus two radii along v4u from p4.
    p3u = p4 - bendingRadius1_ud * v3u
    Dim p4u As Point3d = p3u + (LongerBarLength - 2 * bendingRadius1_ud) * v4u
    Dim ipArray() As Point2d
    Dim p1BL As Point3d
    ' For a hook other than 180 degrees, the corner where the hook leg and the straight run lines
    ' cross becomes a node; it is taken as the first 2D intersection.
    If hookAngle1 <> HookAngle.deg180 Then
      Dim leftLine As New Line2d(Utility.To2d(p2u), Utility.To2d(p1u))
      Dim rightLine As New Line2d(Utility.To2d(p3u), Utility.To2d(p4u))
      ipArray = leftLine.IntersectWith(rightLine)
      p1BL = Utility.To3d(ipArray(0))
    End If

    ' The second hook mirrors the first, with its leg leaving p1dc along v4u turned by the hook
    ' angle.
    v7u = v4u.RotateBy(angle2, Vector3d.ZAxis)
    Dim v2BU As Vector3d = v7u.GetPerpendicularVector
    Dim p4c As Point3d = centerOfHookedBar2 + (0.5 * hookedDiameter2_ud + 0.5 * diameter_ud - bendingRadius1_ud) * v4u
    Dim p1dc As Point3d = p4c - bendingRadius1_ud * v2BU
    Dim p2d As Point3d = p1dc + (hookLength_ud - bendingRadius1_ud) * v7u

    Dim p2BU As Point3d = Nothing
    If hookAngle2 <> CrossTie.HookAngle.deg180 Then
      Dim leftLine2 As New Line2d(Utility.To2d(p3u), Utility.To2d(p4u))
      Dim rightLine2 As New Line2d(Utility.To2d(p1dc), Utility.To2d(p2d))
      ipArray = leftLine2.IntersectWith(rightLine2)
      p2BU = Utility.To3d(ipArray(0))
    End If

    Dim newRebar As Rebar
    ' A 180-degree first hook gets an explicit arc through p3u. Otherwise the chain goes straight
    ' from the hook end to the corner.
    If hookAngle1 = CrossTie.HookAngle.deg180 Then
      newRebar = New Rebar(database,
                       New NodeInput(p2u), New NodeInput(p1u),
                       Rebar.DefaultDirection, diameter_ud, isOverruling, modality,
                       scale, hideData, SpecialEnd.SpecialEndType.None, SpecialEnd.SpecialEndType.None)
      newRebar.BuildMe(New SingleNodeCurvedSectionInput(p3u))

    Else
      newRebar = New Rebar(database,
                  New NodeInput(p2u), New NodeInput(p1BL),
                  Rebar.DefaultDirection, diameter_ud, isOverruling, modality,
                  scale, hideData, SpecialEnd.SpecialEndType.None, SpecialEnd.SpecialEndType.None)
    End If
    ' Nodes are appended in order, so the second end continues from the straight run.
    If hookAngle2 = CrossTie.HookAngle.deg180 Then
      newRebar.BuildMe(New NodeInput(p4u))
      newRebar.BuildMe(New SingleNodeCurvedSectionInput(p1dc))
      newRebar.BuildMe(New NodeInput(p2d))
    Else
      newRebar.BuildMe(New NodeInput(p2BU))
      newRebar.BuildMe(New NodeInput(p2d))
    End If

    newRebar.IncludeLocalDimensions = Options.Current.Rebar.IncludeLocalDimensions
    mIsvalid = True
    mRebar = newRebar
  End Sub

  Public Sub DrawMe()
    If Me.IsValid = True AndAlso mRebar IsNot Nothing Then
      Me.Rebar.DrawMe()
    End If
  End Sub

  Protected Friend ReadOnly Property IsValid As Boolean
    Get
      Return mIsvalid
    End Get
  End Property

  Public ReadOnly Property Rebar As Rebar
    Get
      Return mRebar
    End Get
  End Property
End Class
