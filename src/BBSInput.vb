Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry


''' <summary>
''' Pairs a mark with its rebar sketches. IsVariable decides whether the row shows one or two
''' sketches and whether lengths are averaged.
''' </summary>
Public Class BBSInput
	Dim mRebar1 As Rebar
	Dim mRebar2 As Rebar
	Dim mMark As Mark
	Dim mIsVariable As Boolean

	'''<summary>
	'''Rebar1
	'''</summary>
	ReadOnly Property Rebar1() As Rebar
		Get
			Return mRebar1
		End Get
	End Property

	'''<summary>
	'''Rebar2 if the mark is Variable
	'''</summary>
	ReadOnly Property Rebar2() As Rebar
		Get
			Return mRebar2
		End Get
	End Property

	'''<summary>
	'''Mark of the BBS 
	'''</summary>
	ReadOnly Property Mark() As Mark
		Get
			Return mMark
		End Get
	End Property

	'''<summary>
	'''True if the Mark is variabile
	'''</summary>
	ReadOnly Property IsVariable() As Boolean
		Get
			Return mIsVariable
		End Get
	End Property

	'''<summary>
	'''Constructor when the rebar is not variable
	'''</summary>
	'''<param name="myRebar"></param>
	'''<param name="myMark"></param>
	Friend Sub New(ByVal myRebar As Rebar, ByVal myMark As Mark)
		' Passes Nothing as the second rebar, so the result is never variable, even for a
		' variable mark.
		Me.New(myRebar, Nothing, myMark)
	End Sub

	'''<summary>
	'''Constructor when the rebar is variable
	'''</summary>
	'''<param name="myRebar1"></param>
	'''<param name="myRebar2"></param>
	'''<param name="myMark"></param>
	Friend Sub New(ByVal myRebar1 As Rebar, ByVal myRebar2 As Rebar, ByVal myMark As Mark)
		' And evaluates both operands, so myMark must not be Nothing. The result is variable
		' only when the mark is variable and a second rebar is given. Otherwise Rebar2 is
		' discarded.
		If myMark.IsVariable And Not (myRebar2 Is Nothing) Then
			mIsVariable = True
			mRebar1 = myRebar1
			mRebar2 = myRebar2
			mMark = myMark
		Else
			mIsVariable = False
			mRebar1 = myRebar1
			mRebar2 = Nothing
			mMark = myMark
		End If
	End Sub

End Class
