Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices

''' <summary>
''' Defines a rectangle in space
''' </summary>
''' <remarks></remarks>
Public Class BoundingBox

	Private mTopLeftCorner As Point3d
	Private mTopRightCorner As Point3d
	Private mBottomLeftCorner As Point3d
	Private mBottomRightCorner As Point3d
	Private mAngle_rad As Double
	Private mBase_ud As Double
	Private mHeight_ud As Double
	Private mCenter As Point3d
	Private mIsValid As Boolean


	'''<summary>
	'''Position of the top left corner in drawing units
	'''</summary>
	ReadOnly Property TopLeftCorner() As Point3d
		Get
			Return mTopLeftCorner
		End Get
	End Property

	'''<summary>
	'''Position of the top right corner in drawing units
	'''</summary>
	ReadOnly Property TopRightCorner() As Point3d
		Get
			Return mTopRightCorner
		End Get
	End Property

	'''<summary>
	'''Position of the bottom left corner in drawing units
	'''</summary>
	ReadOnly Property BottomLeftCorner() As Point3d
		Get
			Return mBottomLeftCorner
		End Get
	End Property

	'''<summary>
	'''Position of the bottom right corner in drawing units
	'''</summary>
	ReadOnly Property BottomRightCorner() As Point3d
		Get
			Return mBottomRightCorner
		End Get
	End Property

	'''<summary>
	'''Angle of the bounding box in radians
	'''</summary>
	ReadOnly Property Angle_rad() As Double
		Get
			Return mAngle_rad
		End Get
	End Property

	'''<summary>
	'''Width of the box in drawing units
	'''</summary>
	ReadOnly Property Base_ud() As Double
		Get
			Return mBase_ud
		End Get
	End Property
	'''<summary>
	'''Height of the box in drawing units
	'''</summary>
	ReadOnly Property Height_ud() As Double
		Get
			Return mHeight_ud
		End Get
	End Property

	''' <summary>
	''' False when base or height is zero or negative.
	''' </summary>
	ReadOnly Property IsValid() As Boolean
		Get
			Return mIsValid
		End Get
	End Property

	'''<summary>
	''' Position of the box center
	'''</summary>
	ReadOnly Property Center() As Point3d
		Get
			Return mCenter
		End Get
	End Property

	''' <summary>
	''' With a non-positive size, only the top-left corner, angle and sizes are stored. The
	''' other corners and the center keep their default Point3d values.
	''' </summary>
	Public Sub New(ByVal topLeftCorner As Point3d, ByVal angle_rad As Double, ByVal base_ud As Double, ByVal height_ud As Double)
		If base_ud <= 0 Or height_ud <= 0 Then
			mIsValid = False
		Else
			mIsValid = True
		End If

		mTopLeftCorner = topLeftCorner
		mAngle_rad = angle_rad
		mBase_ud = base_ud
		mHeight_ud = height_ud
		If mIsValid Then SetMe()
	End Sub
	Private Sub SetMe()
		' Corners go from the top-left along versus for the base, and against the
		' perpendicular for the height. BBS steps its rows with the same negated
		' perpendicular.
		Dim versus As Vector3d = Vector3d.XAxis.RotateBy(mAngle_rad, Vector3d.ZAxis).GetNormal()
		Dim outwardsVector As Vector3d = versus.GetPerpendicularVector()
		mTopRightCorner = mTopLeftCorner + (mBase_ud * versus)
		mBottomLeftCorner = (mTopLeftCorner - (mHeight_ud * outwardsVector))
		mBottomRightCorner = mBottomLeftCorner + (mBase_ud * versus)
		' The center is the midpoint of the top-left to bottom-right diagonal, which holds at
		' any angle.
		mCenter = mTopLeftCorner + 0.5 * mTopLeftCorner.GetVectorTo(mBottomRightCorner)
	End Sub

End Class
