' Ensures the drawing has the layers the tool draws on, each with a fixed name and color index.
' Each nested structure holds one layer's name and index in shared fields. ControllaTutti gathers
' them into two parallel arrays and, in one transaction, adds each layer the table lacks. Layers
' that already exist are left unchanged, including their color.
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Public Class AutoRebarLayers

	Public Structure BarreDinamiche
		Public Shared Name As String = "AutoRebar - Rebars"
		Public Shared ColorIndex As Short = 4
	End Structure
	Public Structure BarreStatiche
		Public Shared Name As String = "AutoRebar - exploded Rebars"
		Public Shared ColorIndex As Short = 4
	End Structure
	Public Structure SimboliAnnotazioni
		Public Shared Name As String = "AutoRebar - annotations"
		Public Shared ColorIndex As Short = 7
	End Structure
	Public Structure Marks
		Public Shared Name As String = "AutoRebar - Marks"
		Public Shared ColorIndex As Short = 1
	End Structure
	Public Structure ExplodedMarks
		Public Shared Name As String = "AutoRebar - exploded Marks"
		Public Shared ColorIndex As Short = 7
	End Structure
	Public Structure BBS
		Public Shared Name As String = "AutoRebar - BBS"
		Public Shared ColorIndex As Short = 2
	End Structure
	Public Structure ExplodedBBS
		Public Shared Name As String = "AutoRebar - exploded BBS"
		Public Shared ColorIndex As Short = 7
	End Structure
	Public Structure Calls
		Public Shared Name As String = "AutoRebar - Calls"
		Public Shared ColorIndex As Short = 3
	End Structure
	Public Structure ExplodedCalls
		Public Shared Name As String = "AutoRebar - exploded Calls"
		Public Shared ColorIndex As Short = 7
	End Structure
	Public Structure SecBars
		Public Shared Name As String = "AutoRebar - SecBars"
		Public Shared ColorIndex As Short = 4
	End Structure
	Public Structure ExplodedSecBars
		Public Shared Name As String = "AutoRebar - exploded SecBars"
		Public Shared ColorIndex As Short = 4
	End Structure

	Public Shared Sub ControllaTutti(ByVal databaseIn As Database)
		' Names and Indexes are parallel, with entry k of one matching entry k of the other, so a
		' new layer must go into both arrays at the same position.
		Dim Names() As String = {BarreDinamiche.Name, BarreStatiche.Name, SimboliAnnotazioni.Name, _
								 Marks.Name, ExplodedMarks.Name, BBS.Name, ExplodedBBS.Name, _
								 Calls.Name, ExplodedCalls.Name, SecBars.Name, ExplodedSecBars.Name}
		Dim Indexes() As Short = {BarreDinamiche.ColorIndex, BarreStatiche.ColorIndex, SimboliAnnotazioni.ColorIndex, _
								  Marks.ColorIndex, ExplodedMarks.ColorIndex, BBS.ColorIndex, ExplodedBBS.ColorIndex, _
								  Calls.ColorIndex, ExplodedCalls.ColorIndex, SecBars.ColorIndex, ExplodedSecBars.ColorIndex}
		Using trx = databaseIn.TransactionManager.StartTransaction
			Dim layers = CType(databaseIn.LayerTableId.GetObject(OpenMode.ForRead),  _
								   LayerTable)
			Dim LayerOpenedForWrite As Boolean = False

			' Runs from 1 to the count and reads index i - 1, so all eleven entries are covered.
			For i As Integer = 1 To Names.Count
				If Not layers.Has(Names(i - 1)) Then
					' The table is upgraded at most once, and only when a layer is missing; if
					' every layer exists it stays read-only. For example, if only the BBS layer is
					' missing, there is one upgrade and one new layer with color index 2.
					If Not LayerOpenedForWrite Then
						'Devo aprire il layerTable in scrittura
						layers.UpgradeOpen()
						LayerOpenedForWrite = True
					End If
					'creo il layer
					Dim layerNew As New LayerTableRecord
					layerNew.Name = Names(i - 1)
					layerNew.Color = Color.FromColorIndex(ColorMethod.None, Indexes(i - 1))
					'aggiungo il layer al database
					layers.Add(layerNew)
					' Registers the new record with the transaction, so it is saved or discarded
					' together with it.
					trx.AddNewlyCreatedDBObject(layerNew, True)
				End If
			Next
			' Committed even when no layer was added.
			trx.Commit()
		End Using
	End Sub

End Class
