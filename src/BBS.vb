' Builds a bending schedule table for reinforcement bars as a list of positioned cells, then draws
' them into a block. The constructor turns the inputs into numeric rows sorted by mark, each with
' its mass and share of the total, and formats them as strings in the configured units. It then
' measures the titles and values by building temporary text cells and reading their geometric
' extents. These sizes fix one width per column and one height shared by all data rows. Cells are
' laid out left to right along the table angle, row by row, ending with a total-mass footer;
' DrawMe puts them in the drawing afterwards.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Runtime.InteropServices


Public Class BBS

#Region "Structures"
	''' <summary>
	''' Numeric row for one mark, in millimetres and kilograms; Length2_mm only matters when
	''' IsVariable is true, where it is the end length of a bar set that varies from Length1_mm.
	''' </summary>
	Private Class LineData
		Public MarkNumber As Integer
		Public Diameter_mm As Double
		Public IsVariable As Boolean
		Public Rebar1 As Rebar
		Public Rebar2 As Rebar
		Public Length1_mm As Double
		Public Length2_mm As Double
		Public Quantity As Double
		Public Mass_kg As Double
		Public Percent As Double
		Public Notes As String
	End Class
	''' <summary>
	''' Display form of a LineData row, with every value already converted and rounded to the units
	''' and digits in Options; Length_cu holds "start~end" for variable marks.
	''' </summary>
	Private Class StringLineData
		Public MarkNumber As Integer
		Public Diameter_cu As String
		Public IsVariable As Boolean
		Public Rebar1 As Rebar
		Public Rebar2 As Rebar
		Public Length_cu As String
		Public Quantity As String
		Public Mass_cu As String
		Public Percent As String
		Public Notes As String
	End Class
	''' <summary>
	''' Selects which StringLineData field GetMaxBHforColumn measures; notes is reached through the
	''' Case Else branch.
	''' </summary>
	Private Enum Column
		diameter
		length
		quantity
		mass
		percentage
		notes
	End Enum
#End Region
	Private mDatabase As Database
	''' <summary>
	''' Filled by SetMe in drawing order: the eight header cells, then each data row left to right,
	''' then the footer. DrawMe walks it in that order.
	''' </summary>
	Private mCells As List(Of Cell)
	''' <summary>
	''' Set from the same row masses that GetLineDatas sums for the percentages.
	''' </summary>
	Private mTotalMass_kg As Double

#Region "Public properties and shared routines"
	ReadOnly Property Database As Database
		Get
			Return mDatabase
		End Get
	End Property
	''' <summary>
	''' Same value SetMe reads into myTextHeigth; both take the bending-schedule scale from Options
	''' at call time.
	''' </summary>
	Private ReadOnly Property TextHeigth_ud As Double
		Get
			Return Options.Current.BendingSchedule.TableTextHeigh_ud(Options.Current.ScaleForBendingSchedule)
		End Get
	End Property
	Public ReadOnly Property Cells As List(Of Cell)
		Get
			Return mCells
		End Get
	End Property
	Public ReadOnly Property TotalMass_kg As Double
		Get
			Return mTotalMass_kg
		End Get
	End Property
	''' <summary>
	''' Each property builds a new list on every call, and each string is one stacked line of a
	''' header cell. Unit labels are read from Options when the property is read, so they follow the
	''' current settings. The list Count sets how many lines the header needs.
	''' </summary>
	Class Titles
		Shared ReadOnly Property Mark() As List(Of String)
			Get
				Dim res As New List(Of String)
				res.Add("Mark")
				Return res
			End Get
		End Property
		Shared ReadOnly Property Diameter() As List(Of String)
			Get
				Dim res As New List(Of String)
				res.Add("Φ")
				Dim s As String = ""
				s += "["
				s += Units.ShortName(Options.Current.Units.RebarDiameterUnit)
				s += "]"
				res.Add(s)
				Return res
			End Get
		End Property
		Shared ReadOnly Property Shape() As List(Of String)
			Get
				Dim res As New List(Of String)
				res.Add("Shape")
				Dim s As String = ""
				s += "["
				s += Units.ShortName(Options.Current.Units.LocalDimensionUnit)
				s += "]"
				res.Add(s)
				Return res
			End Get
		End Property

		Shared ReadOnly Property Length() As List(Of String)
			Get
				Dim res As New List(Of String)
				res.Add("Length")
				Dim s As String = ""
				s += "["
				s += Units.ShortName(Options.Current.Units.RebarTotalLengthUnit)
				s += "]"
				res.Add(s)
				Return res
			End Get
		End Property
		Shared ReadOnly Property Quantity() As List(Of String)
			Get
				Dim res As New List(Of String)
				res.Add("QTY")
				Return res
			End Get
		End Property
		Shared ReadOnly Property Mass() As List(Of String)
			Get
				Dim res As New List(Of String)
				res.Add("Mass")
				Dim s As String = ""
				s += "["
				s += Units.ShortName(Options.Current.Units.UnitOfMass)
				s += "]"
				res.Add(s)
				Return res
			End Get
		End Property
		Shared ReadOnly Property Percentage() As List(Of String)
			Get
				Dim res As New List(Of String)
				res.Add("% of")
				res.Add("total")
				Return res
			End Get
		End Property
		Shared ReadOnly Property Notes() As List(Of String)
			Get
				Dim res As New List(Of String)
				res.Add("Notes")
				Return res
			End Get
		End Property
	End Class
	''' <summary>
	''' Width and height measured from geometric extents, in drawing units: Base_ud along X and
	''' Height_ud along Y of the measured objects.
	''' </summary>
	Class BH
		Public Base_ud As Double
		Public Height_ud As Double
	End Class
#End Region


	''' <summary>
	''' Constructor
	''' </summary>
	''' <param name="db">Database where the BBS is printed</param>
	''' <param name="BBSInputs">inputs from the form</param>
	''' <param name="position">upper left corner of the table</param>
	Friend Sub New(ByVal db As Database, ByVal BBSInputs As List(Of BBSInput), ByVal position As Point3d, angle_rad As Double)
		' Database must be set before SetMe, because every measuring helper builds temporary cells
		' against the Database property.
		mDatabase = db
		mCells = New List(Of Cell)
		SetMe(db, BBSInputs, position, angle_rad)
	End Sub


	Private Sub SetMe(ByVal db As Database, ByVal BBSInputs As List(Of BBSInput), ByVal position As Point3d, angle_rad As Double)
		' GetLineDatas also sorts the rows by mark, so the table order comes from the mark numbers
		' and not from the input order.
		Dim lineDatas As List(Of LineData) = GetLineDatas(BBSInputs)
		'get maximum BH for each column
		Dim BHMark As BH = GetMaxBHOfStackedLines(Titles.Mark)
		Dim BHDiameter As BH = GetMaxBHOfStackedLines(Titles.Diameter)
		Dim BHShape As BH = GetMaxBHOfStackedLines(Titles.Shape)
		Dim BHLength As BH = GetMaxBHOfStackedLines(Titles.Length)
		Dim BHQuantity As BH = GetMaxBHOfStackedLines(Titles.Quantity)
		Dim BHMass As BH = GetMaxBHOfStackedLines(Titles.Mass)
		Dim BHPercentage As BH = GetMaxBHOfStackedLines(Titles.Percentage)
		Dim BHNotes As BH = GetMaxBHOfStackedLines(Titles.Notes)
		Dim BHmarkColumn As BH = GetmaxBHforMarkColumn(lineDatas)

		Dim strLineDatas As List(Of StringLineData) = GetStringLineDatas(lineDatas)
		Dim BHDiameterColumn As BH = GetMaxBHforColumn(Column.diameter, strLineDatas)
		Dim BHLengthColumn As BH = GetMaxBHforColumn(Column.length, strLineDatas)
		Dim BHQtyColumn As BH = GetMaxBHforColumn(Column.quantity, strLineDatas)
		Dim BHMassColumn As BH = GetMaxBHforColumn(Column.mass, strLineDatas)
		Dim BHPercentageColumn As BH = GetMaxBHforColumn(Column.percentage, strLineDatas)
		Dim BHNotesColumn As BH = GetMaxBHforColumn(Column.notes, strLineDatas)
		Dim gap As Double = Options.Current.BendingSchedule.Gap_ud(Options.Current.ScaleForBendingSchedule)

		Dim headerH As Double = Math.Max(BHMark.Height_ud, BHDiameter.Height_ud)
		headerH = Math.Max(headerH, BHShape.Height_ud)
		headerH = Math.Max(headerH, BHLength.Height_ud)
		headerH = Math.Max(headerH, BHQuantity.Height_ud)
		headerH = Math.Max(headerH, BHMass.Height_ud)
		headerH = Math.Max(headerH, BHPercentage.Height_ud)
		headerH = Math.Max(headerH, BHNotes.Height_ud)

		' One entry per title, in column order; the tallest title decides how many text lines the
		' header row needs.
		Dim titleLineCounts(7) As Integer
		titleLineCounts(0) = Titles.Mark.Count
		titleLineCounts(1) = Titles.Diameter.Count
		titleLineCounts(2) = Titles.Shape.Count
		titleLineCounts(3) = Titles.Length.Count
		titleLineCounts(4) = Titles.Quantity.Count
		titleLineCounts(5) = Titles.Mass.Count
		titleLineCounts(6) = Titles.Percentage.Count
		titleLineCounts(7) = Titles.Notes.Count
		Dim maximumLines As Integer
		For i = 1 To titleLineCounts.Count
			maximumLines = Math.Max(maximumLines, titleLineCounts(i - 1))
		Next
		Dim myTextHeigth As Double = Options.Current.BendingSchedule.TableTextHeigh_ud(Options.Current.ScaleForBendingSchedule)
		' The header height is rebuilt from the line count rather than from the measured heights
		' above. For example, with two lines (the most any title has), text height 2.5 and gap 1,
		' it gives 2×2.5 + 1×1 = 6, and the next line pads it to 8.
		headerH = maximumLines * myTextHeigth + (maximumLines - 1) * gap
		headerH = headerH + 2 * gap
		' Every data row gets the same height: the tallest measured value in any column, raised to
		' at least the miniature cell height, plus a gap above and below.
		Dim dataH As Double = Math.Max(BHmarkColumn.Height_ud, BHDiameterColumn.Height_ud)
		dataH = Math.Max(dataH, Options.Current.BendingSchedule.MiniatureCellHeigth_ud(Options.Current.ScaleForBendingSchedule))
		dataH = Math.Max(dataH, BHLengthColumn.Height_ud)
		dataH = Math.Max(dataH, BHQtyColumn.Height_ud)
		dataH = Math.Max(dataH, BHMassColumn.Height_ud)
		dataH = Math.Max(dataH, BHPercentageColumn.Height_ud)
		dataH = Math.Max(dataH, BHNotesColumn.Height_ud)
		dataH = dataH + 2 * gap

		' Each column is as wide as the wider of its title and its widest value, plus a gap on
		' each side. A 12-wide title over 8-wide marks with gap 1 gives 14. The shape column uses
		' the miniature cell width in place of measured values.
		Dim markW As Double = Math.Max(BHmarkColumn.Base_ud, BHMark.Base_ud) + 2 * gap
		Dim diameterW As Double = Math.Max(BHDiameterColumn.Base_ud, BHDiameter.Base_ud) + 2 * gap
		Dim shapeW As Double = Math.Max(Options.Current.BendingSchedule.MiniatureCellWidth_ud(Options.Current.ScaleForBendingSchedule), BHShape.Base_ud) + 2 * gap
		Dim lengthW As Double = Math.Max(BHLengthColumn.Base_ud, BHLength.Base_ud) + 2 * gap
		Dim qtyW As Double = Math.Max(BHQtyColumn.Base_ud, BHQuantity.Base_ud) + 2 * gap
		Dim massW As Double = Math.Max(BHMassColumn.Base_ud, BHMass.Base_ud) + 2 * gap
		Dim percW As Double = Math.Max(BHPercentageColumn.Base_ud, BHPercentage.Base_ud) + 2 * gap
		Dim notesW As Double = Math.Max(BHNotesColumn.Base_ud, BHNotes.Base_ud) + 2 * gap
		Dim prev_pt As New Point3d(position.ToArray)
		Dim br_pt As New Point3d(prev_pt.ToArray)
		' versus runs along the table rows at the given angle. feedVector is the negated
		' perpendicular, the same direction BoundingBox uses to go from a top edge to a bottom
		' edge, so each row starts below the previous one.
		Dim versus As Vector3d = Vector3d.XAxis.RotateBy(angle_rad, Vector3d.ZAxis).GetNormal()
		Dim lineFeedVector As Vector3d = versus.GetPerpendicularVector()
		Dim feedVector As Vector3d = -lineFeedVector.GetNormal
		Dim myCell As TextCell
		Dim myBC As BoundingBox

		' Header cells: br_pt is each cell's top-left corner and moves along versus by the width
		' of the cell just placed.
		myBC = New BoundingBox(br_pt, angle_rad, markW, headerH)
		myCell = New TextCell(Database, myBC, Titles.Mark)
		mCells.Add(myCell)
		br_pt = br_pt + markW * versus
		myBC = New BoundingBox(br_pt, angle_rad, diameterW, headerH)
		myCell = New TextCell(Database, myBC, Titles.Diameter)
		mCells.Add(myCell)
		br_pt = br_pt + diameterW * versus
		myBC = New BoundingBox(br_pt, angle_rad, shapeW, headerH)
		myCell = New TextCell(Database, myBC, Titles.Shape)
		mCells.Add(myCell)
		br_pt = br_pt + shapeW * versus
		myBC = New BoundingBox(br_pt, angle_rad, lengthW, headerH)
		myCell = New TextCell(Database, myBC, Titles.Length)
		mCells.Add(myCell)
		br_pt = br_pt + lengthW * versus
		myBC = New BoundingBox(br_pt, angle_rad, qtyW, headerH)
		myCell = New TextCell(Database, myBC, Titles.Quantity)
		mCells.Add(myCell)
		br_pt = br_pt + qtyW * versus
		myBC = New BoundingBox(br_pt, angle_rad, massW, headerH)
		myCell = New TextCell(Database, myBC, Titles.Mass)
		mCells.Add(myCell)
		br_pt = br_pt + massW * versus
		myBC = New BoundingBox(br_pt, angle_rad, percW, headerH)
		myCell = New TextCell(Database, myBC, Titles.Percentage)
		mCells.Add(myCell)
		br_pt = br_pt + percW * versus
		myBC = New BoundingBox(br_pt, angle_rad, notesW, headerH)
		myCell = New TextCell(Database, myBC, Titles.Notes)
		mCells.Add(myCell)
		br_pt = br_pt + notesW * versus


		' One list is reused for every single-line cell, cleared before each use.
		Dim strings As New List(Of String)
		' The first data row starts one header height below the table's top-left corner; prev_pt
		' keeps the start of the current row.
		prev_pt = position + headerH * feedVector
		br_pt = prev_pt
		Dim mkCell As MarkCell
		For Each lineItem In strLineDatas
			myBC = New BoundingBox(br_pt, angle_rad, markW, dataH)
			mkCell = New MarkCell(Database, myBC, lineItem.MarkNumber)
			mCells.Add(mkCell)
			br_pt = br_pt + markW * versus

			strings.Clear()
			strings.Add(lineItem.Diameter_cu)
			myBC = New BoundingBox(br_pt, angle_rad, diameterW, dataH)
			myCell = New TextCell(Database, myBC, strings)
			mCells.Add(myCell)
			br_pt = br_pt + diameterW * versus

			' A variable mark splits the shape column into two half-width miniatures, Rebar1 then
			' Rebar2; either way the column advances by the full shapeW, so later columns stay
			' aligned with the header.
			If lineItem.IsVariable Then
				Dim minicellR1 As New MiniatureCell(New BoundingBox(br_pt, angle_rad, shapeW / 2, dataH), lineItem.Rebar1)
				mCells.Add(minicellR1)
				br_pt = br_pt + shapeW / 2 * versus
				Dim minicellR2 As New MiniatureCell(New BoundingBox(br_pt, angle_rad, shapeW / 2, dataH), lineItem.Rebar2)
				br_pt = br_pt + shapeW / 2 * versus
				mCells.Add(minicellR2)
			Else
				Dim myrCell As New MiniatureCell(New BoundingBox(br_pt, angle_rad, shapeW, dataH), lineItem.Rebar1)
				mCells.Add(myrCell)
				br_pt = br_pt + shapeW * versus
			End If
			strings.Clear()
			strings.Add(lineItem.Length_cu)
			myBC = New BoundingBox(br_pt, angle_rad, lengthW, dataH)
			myCell = New TextCell(Database, myBC, strings)
			mCells.Add(myCell)
			br_pt = br_pt + lengthW * versus

			strings.Clear()
			strings.Add(lineItem.Quantity)
			myBC = New BoundingBox(br_pt, angle_rad, qtyW, dataH)
			myCell = New TextCell(Database, myBC, strings)
			mCells.Add(myCell)
			br_pt = br_pt + qtyW * versus

			strings.Clear()
			strings.Add(lineItem.Mass_cu)
			myBC = New BoundingBox(br_pt, angle_rad, massW, dataH)
			myCell = New TextCell(Database, myBC, strings)
			mCells.Add(myCell)
			br_pt = br_pt + massW * versus

			strings.Clear()
			strings.Add(lineItem.Percent)
			myBC = New BoundingBox(br_pt, angle_rad, percW, dataH)
			myCell = New TextCell(Database, myBC, strings)
			mCells.Add(myCell)
			br_pt = br_pt + percW * versus

			strings.Clear()
			strings.Add(lineItem.Notes)
			myBC = New BoundingBox(br_pt, angle_rad, notesW, dataH)
			myCell = New TextCell(Database, myBC, strings)
			mCells.Add(myCell)
			br_pt = br_pt + notesW * versus

			' Next row: step down by the shared row height and return to the left edge.
			prev_pt = prev_pt + dataH * feedVector
			br_pt = prev_pt
		Next

		'Footer
		mTotalMass_kg = getTotalMass_kg(lineDatas)
		' Total mass is converted to the display unit and rounded to a whole number, e.g. 1234.6
		' kg shown in kilograms becomes "1235".
		Dim strMass As String = Math.Round(Units.Convert(mTotalMass_kg, UnitsOfMass.Kilograms, Options.Current.Units.UnitOfMass), 0).ToString
		Dim width As Double = markW + diameterW + shapeW + lengthW + qtyW + massW + percW + notesW
		Dim txt As String = "Total mass = " + strMass + " " + Units.ShortName(Options.Current.Units.UnitOfMass)
		strings.Clear()
		strings.Add(txt)
		Dim heightFooter As Double = myTextHeigth + 2 * gap
		' br_pt was reset to the start of the row after the last one, so the footer sits right
		' under the data; with no rows it sits right under the header. It spans the summed width
		' of all eight columns.
		Dim footerBC As New BoundingBox(br_pt, angle_rad, width, heightFooter)
		Dim massCell As New TextCell(Database, footerBC, strings)
		mCells.Add(massCell)
	End Sub
	''' <summary>
	''' Keys are mark numbers, so rows come out in ascending mark order. SortedList.Add throws an
	''' ArgumentException if two inputs share a mark number.
	''' </summary>
	Private Function GetSortedBBSInputs(ByVal BBSInputs As List(Of BBSInput)) As SortedList(Of Integer, BBSInput)
		Dim res As New SortedList(Of Integer, BBSInput)
		For Each myInput As BBSInput In BBSInputs
			res.Add(myInput.Mark.MarkNumber, myInput)
		Next
		Return res
	End Function
	''' <summary>
	''' Builds a MarkSymbol for every mark number at the origin with zero angle and measures the
	''' union of their objects, so the result covers the widest and tallest symbol, not their sum.
	''' </summary>
	Private Function GetmaxBHforMarkColumn(ByVal lineDatas As List(Of LineData)) As BH
		Dim DBObjects As New DBObjectCollection
		Dim txtHeigth_ud As Double = Me.TextHeigth_ud
		Dim mPt As New Point3d(0, 0, 0)
		Dim angle As Double = 0
		For Each lineItem As LineData In lineDatas
			Dim sm As New MarkSymbol(Database, lineItem.MarkNumber.ToString, txtHeigth_ud, mPt, angle)
			For Each dbObj As DBObject In sm.DBObjects
				DBObjects.Add(dbObj)
			Next
		Next
		Dim res As BH = GetMaxBH(DBObjects)
		DBObjects.Dispose()
		Return res
	End Function
	''' <summary>
	''' Returns the size of the combined extents of all entities. Any entity whose GeometricExtents
	''' raises an AutoCAD exception is skipped, so it adds nothing to the size.
	''' </summary>
	Public Function GetMaxBH(ByVal DBObjects As DBObjectCollection) As BH
		Dim exts As New Extents3d
		For Each obj As Entity In DBObjects
			Try
				exts.AddExtents(obj.GeometricExtents)
			Catch ex As Autodesk.AutoCAD.Runtime.Exception
				Continue For
			End Try
		Next
		Dim res As BH = New BH

		res.Base_ud = exts.MaxPoint.X - exts.MinPoint.X
		res.Height_ud = exts.MaxPoint.Y - exts.MinPoint.Y
		Return res
	End Function
	''' <summary>
	''' Gathers one column's display strings from every row and measures them as separate
	''' single-line texts.
	''' </summary>
	Private Function GetMaxBHforColumn(ByVal col As Column, ByVal strLineDatas As List(Of StringLineData)) As BH
		Dim strings As New List(Of String)
		Select Case col
			Case Column.diameter
				For Each lineItem As StringLineData In strLineDatas
					strings.Add(lineItem.Diameter_cu)
				Next
			Case Column.length
				For Each lineItem As StringLineData In strLineDatas
					strings.Add(lineItem.Length_cu)
				Next
			Case Column.quantity
				For Each lineItem As StringLineData In strLineDatas
					strings.Add(lineItem.Quantity)
				Next
			Case Column.mass
				For Each lineItem As StringLineData In strLineDatas
					strings.Add(lineItem.Mass_cu)
				Next
			Case Column.percentage
				For Each lineItem As StringLineData In strLineDatas
					strings.Add(lineItem.Percent)
				Next
			Case Else
				For Each lineItem As StringLineData In strLineDatas
					strings.Add(lineItem.Notes)
				Next
		End Select
		Return GetMaxBHOfSingleLines(strings)
	End Function

	''' <summary>
	''' Takes the larger value of each dimension on its own, e.g. (3, 1) and (2, 4) give (3, 4).
	''' </summary>
	Private Overloads Function maxBH(ByVal BH1 As BH, ByVal BH2 As BH) As BH
		Dim res As New BH
		res.Base_ud = Math.Max(BH1.Base_ud, BH2.Base_ud)
		res.Height_ud = Math.Max(BH1.Height_ud, BH2.Height_ud)
		Return res
	End Function
	Private Function GetLineDatas(ByVal BBSInputs As List(Of BBSInput)) As List(Of LineData)
		'Populates the technical data on the BBS
		Dim myBBSInputs = GetSortedBBSInputs(BBSInputs)
		Dim res As List(Of LineData) = New List(Of LineData)
		For Each input As BBSInput In myBBSInputs.Values
			Dim L As New LineData
			L.MarkNumber = input.Mark.MarkNumber
			L.Diameter_mm = input.Mark.Diameter_mm
			L.IsVariable = input.IsVariable
			L.Rebar1 = input.Rebar1
			L.Rebar2 = input.Rebar2
			L.Length1_mm = input.Mark.StartLength_mm
			L.Length2_mm = input.Mark.EndLength_mm
			L.Quantity = input.Mark.NumberOfBars
			Dim lungh As Double
			' A variable mark is costed at the average of its start and end lengths: 10 bars from
			' 1000 to 2000 mm give 10 × 1500 = 15000 mm in total.
			If L.IsVariable Then
				lungh = L.Quantity * (L.Length1_mm + L.Length2_mm) / 2
			Else
				lungh = L.Quantity * L.Length1_mm
			End If
			'steel density 7850 kg/m3, mm --> m
			L.Mass_kg = Constants.SteelWeight_kgm3 * Math.PI * Math.Pow((L.Diameter_mm / 1000), 2) / 4 * (lungh / 1000)
			L.Notes = input.Mark.Notes
			res.Add(L)
		Next
		Dim totalMass As Double = 0
		For Each L As LineData In res
			totalMass += L.Mass_kg
		Next
		For Each L As LineData In res
			' The zero check keeps an empty or massless schedule from dividing by zero. Masses of
			' 30 and 10 kg give 75 and 25.
			If totalMass <> 0 Then L.Percent = L.Mass_kg / totalMass * 100 Else L.Percent = 0
		Next
		Return res
	End Function
	''' <summary>
	''' Every string gets its own temporary TextCell in the same 2×2 box centred on the origin, so
	''' their extents overlap and merge, not stack. The temporary cells are disposed once measured.
	''' </summary>
	Private Function GetMaxBHOfSingleLines(ByVal strings As List(Of String)) As BH
		Dim DBObjects As New DBObjectCollection
		Dim mPt As New Point3d(-1, 1, 0)
		Dim tmpBC As New BoundingBox(mPt, 0, 2, 2)
		Dim mylist As New List(Of String)
		Dim cellTmp As TextCell
		Dim cellList As New List(Of Cell)
		For Each str As String In strings
			mylist.Clear()
			mylist.Add(str)
			cellTmp = New TextCell(Database, tmpBC, mylist)
			cellList.Add(cellTmp)
			For Each obj As DBObject In cellTmp.DBObjects
				DBObjects.Add(obj)
			Next
		Next
		Dim res As BH = GetMaxBH(DBObjects)
		For Each myCell As Cell In cellList
			myCell.Dispose()
		Next
		Return res
	End Function
	''' <summary>
	''' All strings go into one TextCell as stacked lines, so the height covers every line. The cell
	''' is disposed when the Using block exits, after GetMaxBH has returned its result.
	''' </summary>
	Public Function GetMaxBHOfStackedLines(ByVal strings As List(Of String)) As BH
		Dim mPt As New Point3d(-1, 1, 0)
		Dim tmpBC As New BoundingBox(mPt, 0, 2, 2)
		Using myCell As New TextCell(Database, tmpBC, strings)
			Return GetMaxBH(myCell.DBObjects)
		End Using
	End Function

	Private Function GetStringLineDatas(ByVal lineDatas As List(Of LineData)) As List(Of StringLineData)
		Dim res As List(Of StringLineData) = New List(Of StringLineData)
		For Each l As LineData In lineDatas
			Dim s As New StringLineData
			s.MarkNumber = l.MarkNumber
			' The diameter text carries the Φ prefix, and the number is rounded to the configured
			' diameter digits after unit conversion.
			s.Diameter_cu = "Φ" + Math.Round(Units.Convert(l.Diameter_mm, UnitsValue.Millimeters, Options.Current.Units.RebarDiameterUnit), Options.Current.Digits.RebarDiameterDigits).ToString
			s.IsVariable = l.IsVariable
			s.Rebar1 = l.Rebar1
			s.Rebar2 = l.Rebar2
			s.Length_cu = Math.Round(Units.Convert(l.Length1_mm, UnitsValue.Millimeters, Options.Current.Units.RebarTotalLengthUnit), Options.Current.Digits.RebarTotalLengthDigits).ToString
			If l.IsVariable Then
				s.Length_cu += "~"
				s.Length_cu += Math.Round(Units.Convert(l.Length2_mm, UnitsValue.Millimeters, Options.Current.Units.RebarTotalLengthUnit), Options.Current.Digits.RebarTotalLengthDigits).ToString
			End If
			s.Quantity = l.Quantity.ToString
			s.Mass_cu = Math.Round(Units.Convert(l.Mass_kg, UnitsOfMass.Kilograms, Options.Current.Units.UnitOfMass), Options.Current.Digits.SingleRebarMassDigits).ToString
			' Percent is always shown to one decimal with a percent sign, e.g. 33.333 becomes
			' "33.3%".
			s.Percent = Math.Round(l.Percent, 1).ToString + "%"
			s.Notes = l.Notes
			res.Add(s)
		Next
		Return res
	End Function
	''' <summary>
	''' Same sum as totalMass in GetLineDatas, so the footer agrees with the percentages.
	''' </summary>
	Private Function getTotalMass_kg(ByVal lineDatas As List(Of LineData)) As Double
		Dim res As Double = 0
		For Each lineItem As LineData In lineDatas
			res += lineItem.Mass_kg
		Next
		Return res
	End Function
#Region "Draws the table"

	''' <summary>
	''' Draws the BBS object
	''' </summary>
	''' <param name="BTRName">name of the block where to draw the table</param>
	''' <remarks></remarks>
	Public Sub DrawMe(ByVal BTRName As String)
		' Each cell draws itself into the named block, in the order SetMe created them.
		For Each myCell As Cell In Cells
			myCell.DrawMe(Database, BTRName)
		Next
	End Sub
#End Region
End Class
