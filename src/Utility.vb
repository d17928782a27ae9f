Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.ApplicationServices
Public Class Utility

#Region "AddEntity"
	''' <summary>
	'''  Add an entity to a block table record with custom name
	''' </summary>
	'''<param name="DBIn">Input Database</param>
	'''<param name="entityIn">Entity to add</param>
	'''<param name="BTRNameIn">BTR Custom name</param>
	'''<returns>Return the ObjectId od added entity</returns>
	Public Shared Function AddToBTR(ByVal DBIn As Database, ByVal entityIn As Entity, ByVal BTRNameIn As String) As ObjectId
		Using trans As Transaction = DBIn.TransactionManager.StartTransaction
			Dim btBlockTable As BlockTable = DBIn.BlockTableId.GetObject(OpenMode.ForRead)
			Dim btrBTR As BlockTableRecord = Nothing
			'open and add BTR
			If btBlockTable.Has(BTRNameIn) Then
				' An existing record is reused. A missing one is created with only a name and
				' committed together with the entity, even if the name is not meant to be a block.
				btrBTR = btBlockTable(BTRNameIn).GetObject(OpenMode.ForWrite)
			Else
				btrBTR = New BlockTableRecord()
				btrBTR.Name = BTRNameIn
				btBlockTable.UpgradeOpen()
				btBlockTable.Add(btrBTR)
				trans.AddNewlyCreatedDBObject(btrBTR, True)
			End If
			'add the entity
			btrBTR.AppendEntity(entityIn)
			trans.AddNewlyCreatedDBObject(entityIn, True)
			trans.Commit()
			Return entityIn.ObjectId
		End Using
	End Function
	''' <summary>
	'''  Add a list of entities to a block table record with custom name
	''' </summary>
	'''<param name="DBIn">Input Database</param>
	'''<param name="entitiesIn">Entities collection to add</param>
	'''<param name="BTRNameIn">BTR Custom name</param>
	'''<returns>Return a collection of added entities' ObjectIds</returns>
	Public Shared Function AddToBTR(ByVal DBIn As Database, ByVal entitiesIn As List(Of Entity), ByVal BTRNameIn As String) As ObjectIdCollection
		Dim outputObjectsIds As New ObjectIdCollection
		Using trans As Transaction = DBIn.TransactionManager.StartTransaction
			Dim btBlockTable As BlockTable = DBIn.BlockTableId.GetObject(OpenMode.ForRead)
			Dim btrBTR As BlockTableRecord = Nothing
			'open and add BTR
			If btBlockTable.Has(BTRNameIn) Then
				btrBTR = btBlockTable(BTRNameIn).GetObject(OpenMode.ForWrite)
			Else
				btrBTR = New BlockTableRecord()
				btrBTR.Name = BTRNameIn
				btBlockTable.UpgradeOpen()
				btBlockTable.Add(btrBTR)
				trans.AddNewlyCreatedDBObject(btrBTR, True)
			End If
			'add entities
			For Each entityIn As Entity In entitiesIn
				' All entities share one transaction, so an exception here discards every entity
				' and any record created above.
				btrBTR.AppendEntity(entityIn)
				trans.AddNewlyCreatedDBObject(entityIn, True)
				outputObjectsIds.Add(entityIn.Id)
			Next
			trans.Commit()
			Return outputObjectsIds
		End Using
	End Function
	''' <summary>
	'''  Add a list of entities to a block table record with custom name
	''' </summary>
	'''<param name="DBIn">Input Database</param>
	'''<param name="entitiesIn">Entities collection to add</param>
	'''<param name="BTRNameIn">BTR Custom name</param>
	'''<returns>Return a collection of added entities' ObjectIds</returns>
	Public Shared Function AddToBTR(ByVal DBIn As Database, ByVal entitiesIn As DBObjectCollection, ByVal BTRNameIn As String) As ObjectIdCollection
		Dim outputObjectsIds As New ObjectIdCollection
		Using trans As Transaction = DBIn.TransactionManager.StartTransaction
			Dim btBlockTable As BlockTable = DBIn.BlockTableId.GetObject(OpenMode.ForRead)
			Dim btrBTR As BlockTableRecord = Nothing
			'open and add BTR
			If btBlockTable.Has(BTRNameIn) Then
				btrBTR = btBlockTable(BTRNameIn).GetObject(OpenMode.ForWrite)
			Else
				btrBTR = New BlockTableRecord()
				btrBTR.Name = BTRNameIn
				btBlockTable.UpgradeOpen()
				btBlockTable.Add(btrBTR)
				trans.AddNewlyCreatedDBObject(btrBTR, True)
			End If
			'add entities
			For Each entityIn In entitiesIn
				' Any object that fails to append is skipped, and it is left out of the returned
				' ids while the others are still committed. The List overload has no such catch,
				' so one failure there aborts the whole batch.
				Try
					btrBTR.AppendEntity(entityIn)
					trans.AddNewlyCreatedDBObject(entityIn, True)
					outputObjectsIds.Add(entityIn.Id)
				Catch
				End Try

			Next
			trans.Commit()
			Return outputObjectsIds
		End Using
	End Function
	''' <summary>
	'''  Add en entity to model space
	''' </summary>
	'''<param name="DBIn">Input Database</param>
	'''<param name="entityIn">Entity to add</param>
	'''<returns>Return the ObjectId of added entity</returns>
	Public Shared Function AddToModelSpace(ByVal DBIn As Database, ByVal entityIn As Entity) As ObjectId
		Return AddToBTR(DBIn, entityIn, BlockTableRecord.ModelSpace)
	End Function
	''' <summary>
	'''  Add a list of entities to model space
	''' </summary>
	'''<param name="DBIn">Input Database</param>
	'''<param name="entitiesIn">Entities to add</param>
	'''<returns>Return a collection of added entities' ObjectIds</returns>
	Public Shared Function AddToModelSpace(ByVal DBIn As Database, ByVal entitiesIn As List(Of Entity)) As ObjectIdCollection
		Return AddToBTR(DBIn, entitiesIn, BlockTableRecord.ModelSpace)
	End Function
	''' <summary>
	'''  Add a list of entities to model space
	''' </summary>
	'''<param name="DBIn">Input Database</param>
	'''<param name="entitiesIn">Entities to add</param>
	'''<returns>Return a collection of added entities' ObjectIds</returns>
	Public Shared Function AddToModelSpace(ByVal DBIn As Database, ByVal entitiesIn As DBObjectCollection) As ObjectIdCollection
		Return AddToBTR(DBIn, entitiesIn, BlockTableRecord.ModelSpace)
	End Function

	''' <summary>
	'''  Add en entity to paper space
	''' </summary>
	'''<param name="DBIn">Input Database</param>
	'''<param name="entityIn">Entity to add</param>
	'''<returns>Return the ObjectId of added entity</returns>
	Public Shared Function AddToPaperSpace(ByVal DBIn As Database, ByVal entityIn As Entity) As ObjectId
		' BlockTableRecord.PaperSpace names the paper space record of the active layout, not every
		' layout.
		Return AddToBTR(DBIn, entityIn, BlockTableRecord.PaperSpace)
	End Function
	''' <summary>
	'''  Add a list of entities to paper space
	''' </summary>
	'''<param name="DBIn">Input Database</param>
	'''<param name="entitiesIn">Entities to add</param>
	'''<returns>Return a collection of added entities' ObjectIds</returns>
	Public Shared Function AddToPaperSpace(ByVal DBIn As Database, ByVal entitiesIn As List(Of Entity)) As ObjectIdCollection
		Return AddToBTR(DBIn, entitiesIn, BlockTableRecord.PaperSpace)
	End Function
	''' <summary>
	'''  Add a list of entities to paper space
	''' </summary>
	'''<param name="DBIn">Input Database</param>
	'''<param name="entitiesIn">Entities to add</param>
	'''<returns>Return a collection of added entities' ObjectIds</returns>
	Public Shared Function AddToPaperSpace(ByVal DBIn As Database, ByVal entitiesIn As DBObjectCollection) As ObjectIdCollection
		Return AddToBTR(DBIn, entitiesIn, BlockTableRecord.PaperSpace)
	End Function

	''' <summary>
	'''  Add a list of entities to current space
	''' </summary>
	'''<param name="DBIn">Input Database</param>
	'''<param name="entitiesIn">Entities to add</param>
	'''<returns>Return a collection of added entities' ObjectIds</returns>
	Public Shared Function AddToCurrentSpace(ByVal DBIn As Database, ByVal entitiesIn As List(Of Entity)) As ObjectIdCollection
		Dim outputObjectsIds As New ObjectIdCollection
		Using trans As Transaction = DBIn.TransactionManager.StartTransaction
			' CurrentSpaceId follows the active space, so the target changes when the user
			' switches between model space and a layout.
			Dim btrBTR As BlockTableRecord = DBIn.CurrentSpaceId.GetObject(OpenMode.ForWrite)
			'add entities
			For Each entityIn As Entity In entitiesIn
				btrBTR.AppendEntity(entityIn)
				trans.AddNewlyCreatedDBObject(entityIn, True)
				outputObjectsIds.Add(entityIn.Id)
			Next
			trans.Commit()
			Return outputObjectsIds
		End Using
	End Function
	''' <summary>
	'''  Add an entity to current space
	''' </summary>
	'''<param name="DBIn">Input Database</param>
	'''<param name="entityIn">Entity to add</param>
	'''<returns>Return the ObjectId of added entity</returns>
	Public Shared Function AddToCurrentSpace(ByVal DBIn As Database, ByVal entityIn As Entity) As ObjectId
		Using trans As Transaction = DBIn.TransactionManager.StartTransaction
			Dim btrBTR As BlockTableRecord = DBIn.CurrentSpaceId.GetObject(OpenMode.ForWrite)
			btrBTR.AppendEntity(entityIn)
			trans.AddNewlyCreatedDBObject(entityIn, True)
			trans.Commit()
			Return entityIn.ObjectId
		End Using
	End Function

	''' <summary>
	'''  Add a list of entities to current space
	''' </summary>
	'''<param name="DBIn">Input Database</param>
	'''<param name="entitiesIn">Entities to add</param>
	'''<returns>Return a collection of added entities' ObjectIds</returns>
	Public Shared Function AddToCurrentSpace(ByVal DBIn As Database, ByVal entitiesIn As DBObjectCollection) As ObjectIdCollection
		Dim outputObjectsIds As New ObjectIdCollection
		Using trans As Transaction = DBIn.TransactionManager.StartTransaction
			Dim btrBTR As BlockTableRecord = DBIn.CurrentSpaceId.GetObject(OpenMode.ForWrite)
			'add entities
			For Each entityIn In entitiesIn
				btrBTR.AppendEntity(entityIn)
				trans.AddNewlyCreatedDBObject(entityIn, True)
				outputObjectsIds.Add(entityIn.Id)
			Next
			trans.Commit()
			Return outputObjectsIds
		End Using
	End Function
#End Region
#Region "EraseEntity"
	''' <summary>
	'''  Erase an entity from its objectId. if the objectId is not valid or null or already erased nothing will be done
	''' </summary>
	'''<param name="objectId">The object id to delete</param>
	''' <remarks>if the objectId is not valid or null or already erased nothing will be done</remarks>
	Public Shared Sub EraseEntity(ByVal objectId As ObjectId)
		' VB Or evaluates every operand. An invalid, null or already erased id is skipped
		' silently.
		If (Not objectId.IsValid Or objectId.IsNull Or objectId.IsErased) Then Exit Sub
		Using trans As Transaction = objectId.Database.TransactionManager.StartTransaction
			Dim entity As Entity = objectId.GetObject(OpenMode.ForWrite)
			entity.Erase(True)
			trans.Commit()
		End Using
	End Sub
	''' <summary>
	'''  Erase entities from their objectId. if the objectId is not valid or null or already erased nothing will be done
	''' </summary>
	'''<param name="myObjectIdCollection">A collection of the objectIds to delete</param>
	''' <remarks>if the objectId is not valid or null or already erased nothing will be done</remarks>
	Public Shared Sub EraseEntity(ByVal myDatabase As Database, ByVal myObjectIdCollection As ObjectIdCollection)
		If myObjectIdCollection.Count = 0 Then Exit Sub
		Dim entity As Entity
		Dim objectId As ObjectId
		' All erasures share one transaction, so a failure on one id discards every erasure in the
		' batch.
		Using trans As Transaction = myDatabase.TransactionManager.StartTransaction
			For Each objectId In myObjectIdCollection
				If (Not objectId.IsValid Or objectId.IsNull Or objectId.IsErased) Then
					Continue For
				Else
					entity = objectId.GetObject(OpenMode.ForWrite)
					entity.Erase(True)
				End If
			Next
			trans.Commit()
		End Using
	End Sub
	''' <summary>
	'''  Erase entities from their objectId. if the objectId is not valid or null or already erased nothing will be done
	''' </summary>
	'''<param name="myDBObjectCollection">A collection of the objects to delete</param>
	''' <remarks>if the objectId is not valid or null or already erased nothing will be done</remarks>
	Public Shared Sub EraseEntity(ByVal myDatabase As Database, ByVal myDBObjectCollection As DBObjectCollection)
		If myDBObjectCollection.Count = 0 Then Exit Sub
		Dim dbObj As DBObject
		Dim entity As Entity
		Dim objectId As ObjectId
		Using trans As Transaction = myDatabase.TransactionManager.StartTransaction
			For Each dbObj In myDBObjectCollection
				' Objects not yet in a database have a null Id and are skipped.
				objectId = dbObj.Id
				If (Not objectId.IsValid Or objectId.IsNull Or objectId.IsErased) Then
					Continue For
				Else
					entity = objectId.GetObject(OpenMode.ForWrite)
					entity.Erase(True)
				End If
			Next
			trans.Commit()
		End Using
	End Sub
#End Region
#Region "UcsTransformations"
	''' <summary>
	'''  Transform a LocalPoint3d to GlobalPoint3d
	''' </summary>
	'''<param name="myLocalPoint3d">Point3d expressed in local coordinates</param>
	'''<param name="myDwg">Current document</param>
	'''<returns>Return the Point3d expressed in global coordinates</returns>
	Public Shared Function ToGlobal(ByVal myLocalPoint3d As Point3d, ByVal myDwg As Document) As Point3d
		Return myLocalPoint3d.TransformBy(myDwg.Editor.CurrentUserCoordinateSystem)
	End Function
	''' <summary>
	'''  Transform a LocalVector3d to GlobalVector3d
	''' </summary>
	'''<param name="myLocalVector3d">Vector3d expressed in local coordinates</param>
	'''<param name="myDwg">Current document</param>
	'''<returns>Return the Vector3d expressed in global coordinates</returns>
	Public Shared Function ToGlobal(ByVal myLocalVector3d As Vector3d, ByVal myDwg As Document) As Vector3d
		Return myLocalVector3d.TransformBy(myDwg.Editor.CurrentUserCoordinateSystem)
	End Function
	''' <summary>
	'''  Transform a LocalAngle to GlobalAngle
	''' </summary>
	'''<param name="myLocalAngle">Angle expressed in local coordinates</param>
	'''<param name="myDwg">Current document</param>
	'''<returns>Return the Angle expressed in global coordinates</returns>
	Public Shared Function ToGlobal(ByVal myLocalAngle As Double, ByVal myDwg As Document) As Double
		Return (UcsAngle(myDwg) + myLocalAngle)
	End Function
	''' <summary>
	'''  Transform a GlobalPoint3d to LocalPoint3d
	''' </summary>
	'''<param name="myGlobalPoint3d">Point3d expressed in global coordinates</param>
	'''<param name="myDwg">Current document</param>
	'''<returns>Return the Point3d expressed in local coordinates</returns>
	Public Shared Function ToLocal(ByVal myGlobalPoint3d As Point3d, ByVal myDwg As Document) As Point3d
		Return (myGlobalPoint3d.TransformBy(myDwg.Editor.CurrentUserCoordinateSystem.Inverse()))
	End Function
	''' <summary>
	'''  Transform a GlobalVector3d to LocalVector3d
	''' </summary>
	'''<param name="myGlobalVector3d">Vector3d expressed in global coordinates</param>
	'''<param name="myDwg">Current document</param>
	'''<returns>Return the Vector3d expressed in local coordinates</returns>
	Public Shared Function ToLocal(ByVal myGlobalVector3d As Vector3d, ByVal myDwg As Document) As Vector3d
		Return (myGlobalVector3d.TransformBy(myDwg.Editor.CurrentUserCoordinateSystem.Inverse()))
	End Function
	''' <summary>
	'''  Transform a GlobalAngle to LocalAngle
	''' </summary>
	'''<param name="myGlobalAngle">Angle expressed in global coordinates</param>
	'''<param name="myDwg">Current document</param>
	'''<returns>Return the Angle expressed in local coordinates</returns>
	Public Shared Function ToLocal(ByVal myGlobalAngle As Double, ByVal myDwg As Document) As Double
		Return (myGlobalAngle - UcsAngle(myDwg))
	End Function
	''' <summary>
	'''  Get the angle between UCS X axis and global X axis
	''' </summary>
	'''<param name="myDocument">Current document</param>
	'''<returns>Return the Angle expressed in global coordinates (rad)</returns>
	Public Shared Function UcsAngle(ByVal myDocument As Document) As Double
		' Only the rotation of the UCS X direction about world Z is captured here. This is the
		' offset that both angle overloads of ToGlobal and ToLocal add or subtract.
		Return AngleFromVaToVb(Vector3d.XAxis, myDocument.Database.Ucsxdir)
	End Function
#End Region
#Region "BulgeCalculation"
	''' <summary>
	'''  Calculate relative Angle bulge for polylines
	''' </summary>
	'''<param name="Angle_rad">Angle between entry and exit in radiants</param>
	'''<returns>Return the bulge value</returns>
	Public Shared Function GetBulgeForAngle(ByVal Angle_rad As Double) As Double
		' The result equals tan(Angle_rad / 4), the standard polyline bulge for an arc that turns
		' the path by Angle_rad. For example, Angle_rad = PI / 2 gives internalAngle = PI / 4 and
		' (1 - 0.7071) / 0.7071 = 0.4142, and Angle_rad = PI gives a bulge of 1, a half circle.
		Dim internalAngle As Double = (Math.PI - Angle_rad) / 2
		Return (1 - Math.Sin(internalAngle)) / Math.Cos(internalAngle)
	End Function
	''' <summary>
	'''  Calculate relative Angle bulge's distance for polylines
	''' </summary>
	'''<param name="Angle_rad">Angle between entry and exit in radiants</param>
	'''<returns>Return the distance</returns>
	Public Shared Function GetBulgeDistanceForAngle(ByVal Angle_rad As Double, ByVal raggio As Double) As Double
		' The result equals |raggio * tan(Angle_rad / 2)|, the distance from the corner to each
		' point where an arc of radius raggio meets the two straight legs. For example, Angle_rad
		' = PI / 2 and raggio = 10 give internalAngle = PI / 4, tan = 1 and a distance of 10.
		Dim internalAngle As Double = (Math.PI - Angle_rad) / 2
		Return Math.Abs(raggio / Math.Tan(internalAngle))
	End Function
#End Region
#Region "InsertBlock"
	''' <summary>
	''' Inserts the specified dynamic block in a BlockTableRecord
	''' </summary>
	'''<param name="databaseIn">Current Database</param>
	'''<param name="BTRToAddTo">BlockTableRecord's Name would be add to. It must exist</param>
	'''<param name="InsPt">Insertion Point</param>
	'''<param name="rotation">Rotation for the block to insert</param>
	'''<param name="BlockName">BlockName to insert</param>
	'''<param name="XScale">Value for XScale</param>
	'''<param name="YScale">Value for YScale</param>
	'''<param name="ZScale">Value for ZScale</param>
	'''<returns>Returns the ObjectId</returns>
	Public Shared Function InsertBlock(ByVal databaseIn As Database, ByVal BTRToAddTo As String, ByVal InsPt As Point3d, ByVal rotation As Double, ByVal BlockName As String, ByVal XScale As Double, ByVal YScale As Double, ByVal ZScale As Double) As ObjectId
		Using trans As Transaction = databaseIn.TransactionManager.StartTransaction
			Dim btId As ObjectId = databaseIn.BlockTableId
			Dim bt As BlockTable = btId.GetObject(OpenMode.ForRead)
			' Returning inside the Using disposes the transaction without commit. Nothing has been
			' changed yet, and the caller receives ObjectId.Null.
			If (Not bt.Has(BlockName)) Then Return Nothing
			If (Not bt.Has(BTRToAddTo)) Then Return Nothing
			btId = bt.Item(BlockName)
			Dim fDefRecord As BlockTableRecord = btId.GetObject(OpenMode.ForRead)
			btId = bt(BTRToAddTo)
			Dim btrBTR As BlockTableRecord = btId.GetObject(OpenMode.ForWrite)
			Dim bref As New BlockReference(InsPt, fDefRecord.Id) With {.ScaleFactors = New Scale3d(XScale, YScale, ZScale)}
			bref.Rotation = rotation
			btrBTR.AppendEntity(bref)
			trans.AddNewlyCreatedDBObject(bref, True)
			' Attributes can be appended only after the reference is database resident.
			' SetAttributeFromBlock reads BlockTransform, so scale and rotation must already be
			' set above.
			Dim attCol As AttributeCollection = bref.AttributeCollection
			' Each attribute definition in the block gets its own reference, positioned through
			' the insertion transform. Other entities in the definition are skipped.
			For Each attId As ObjectId In fDefRecord
				Dim dbObj As Entity = attId.GetObject(OpenMode.ForRead)
				If TypeOf dbObj Is AttributeDefinition Then
					Dim attDef As AttributeDefinition = dbObj
					Dim attRef As New AttributeReference
					attRef.SetAttributeFromBlock(attDef, bref.BlockTransform)
					attCol.AppendAttribute(attRef)
					trans.AddNewlyCreatedDBObject(attRef, True)
				End If
			Next
			trans.Commit()
			Return bref.Id
		End Using
	End Function
	''' <summary>
	''' Inserts the the modelspace of the requested file in a BlockTableRecord
	''' </summary>
	'''<param name="destinationDBIn">Current Database</param>
	'''<param name="sourceFileNameIn">FileName of file contains modelspace to insert</param>
	'''<param name="newBlockNameIn">Name for the new block</param>
	'''<returns>Returns the BlockTableRecord's ObjectId</returns>
	''' <Remarks>If the new block name already exist, operation will be aborted</Remarks>
	Public Shared Function InsertBlockFromExternalModelSpace(ByVal destinationDBIn As Database, ByVal sourceFileNameIn As String, ByVal newBlockNameIn As String) As ObjectId
		Using trans As Transaction = destinationDBIn.TransactionManager.StartTransaction
			'look for my blocktable in actual database
			Dim btId As ObjectId = destinationDBIn.BlockTableId
			Dim bt As BlockTable = btId.GetObject(OpenMode.ForRead)
			'look for newblock
			If bt.Has(newBlockNameIn) Then Return Nothing
			' The database is created without a default drawing and without a document, which
			' ReadDwgFile requires.
			Using sourceDB As New Database(False, True)
				Try
					sourceDB.ReadDwgFile(sourceFileNameIn, FileOpenMode.OpenForReadAndAllShare, True, "")
				Catch ex As System.Exception
					' Any failure while reading the file is reported as file not found, and the
					' method returns ObjectId.Null.
					MsgBox("File " & sourceFileNameIn & " non trovato", MsgBoxStyle.OkOnly, Constants.AppName)
					Return Nothing
				End Try
				' The source model space becomes a new block definition named newBlockNameIn. The
				' name was checked above, so an existing block is never overwritten here.
				destinationDBIn.Insert(newBlockNameIn, sourceDB, True)
				btId = bt(newBlockNameIn)
				trans.Commit()
				Return btId
			End Using
		End Using
	End Function

	''' <summary>
	''' Update the value of the requested attribute tag of the requested blockId
	''' </summary>
	'''<param name="BlockID">BlockReference Id witch contains the attribute tag</param>
	'''<param name="AttributeTag">Tag of the attribute to update</param>
	'''<param name="AttributeValue">Value to be assigned to the attribute tag</param>
	Public Shared Sub UpdateAttributeValue(ByVal BlockID As ObjectId, ByVal AttributeTag As String, ByVal AttributeValue As String)
		Using trans As Transaction = BlockID.Database.TransactionManager.StartTransaction
			Dim bkref As BlockReference = BlockID.GetObject(OpenMode.ForRead)
			Dim attCol As AttributeCollection = bkref.AttributeCollection
			For Each attId As ObjectId In attCol
				Dim attRef As AttributeReference
				attRef = attId.GetObject(OpenMode.ForWrite)
				' Tags match case-insensitively, and only the first match is updated.
				If attRef.Tag.Equals(AttributeTag, StringComparison.OrdinalIgnoreCase) Then
					attRef.TextString = AttributeValue
					Exit For
				End If
			Next
			trans.Commit()
		End Using
	End Sub
	''' <summary>
	''' Update the value of the requested attributes tag of the requested blockId
	''' </summary>
	'''<param name="BlockID">BlockReference Id witch contains the attribute tags</param>
	'''<param name="AttributeTagsValues">Dictionary Tag - Value of the attributes to update</param>
	Public Shared Sub UpdateAttributeValues(ByVal BlockID As ObjectId, ByVal AttributeTagsValues As Dictionary(Of String, String))
		Using trans As Transaction = BlockID.Database.TransactionManager.StartTransaction
			Dim bkref As BlockReference = BlockID.GetObject(OpenMode.ForRead)
			Dim attCol As AttributeCollection = bkref.AttributeCollection
			For Each attId As ObjectId In attCol
				Dim attRef As AttributeReference
				attRef = attId.GetObject(OpenMode.ForWrite)
				' The lookup uses the dictionary's own key comparer, so with the default comparer
				' case matters, unlike UpdateAttributeValue.
				If AttributeTagsValues.ContainsKey(attRef.Tag) Then
					attRef.TextString = AttributeTagsValues(attRef.Tag)
				End If
			Next
			trans.Commit()
		End Using
	End Sub

	''' <summary>
	''' Update the value of the attributes' tag of the requested blockId. The input list of attributes' value are ordered as the attributes' collection
	''' </summary>
	'''<param name="BlockID">BlockReference Id witch contains the attribute tags</param>
	'''<param name="AttributeValues">List of the attributes' value to update</param>
	Public Shared Sub UpdateAttributeValues(ByVal BlockID As ObjectId, ByVal AttributeValues As List(Of String))
		Using trans As Transaction = BlockID.Database.TransactionManager.StartTransaction
			Dim bkref As BlockReference = BlockID.GetObject(OpenMode.ForRead)
			Dim attCol As AttributeCollection = bkref.AttributeCollection
			Dim counter As Integer
			' Values are assigned by position. Extra values are ignored, and attributes past the
			' end of the list keep their text.
			For counter = 1 To attCol.Count
				If counter > AttributeValues.Count Then Exit For
				Dim attRef As AttributeReference
				attRef = attCol.Item(counter - 1).GetObject(OpenMode.ForWrite)
				attRef.TextString = AttributeValues.Item(counter - 1)
			Next
			trans.Commit()
		End Using
	End Sub
#End Region
#Region "Get"
	''' <summary>
	''' Returns the objectids of the requested dynamic block's reference
	''' </summary>
	'''<param name="dynamicBlockName">BlockName to insert</param>
	'''<returns>Returns a ObjectIdCollection</returns>
	''' 
	Public Shared Function GetDynamicBlockReferenceIds(
	 ByVal databaseIn As Database,
	 ByVal dynamicBlockName As String) As ObjectIdCollection

		'Initialize list for the dynamic instance reference ids
		Dim objIdCol As New ObjectIdCollection

		'Start a transaction
		Using trans As Transaction = databaseIn.TransactionManager.StartTransaction()

			'Get the block table
			Dim blkTbl As BlockTable = trans.GetObject(databaseIn.BlockTableId, OpenMode.ForRead)

			'Check if the dynamic block definition exists
			If Not blkTbl.Has(dynamicBlockName) Then Return objIdCol

			'Get the block table record referenced by the dynamic block
			Dim btrDynBlock As BlockTableRecord = blkTbl.Item(dynamicBlockName).GetObject(OpenMode.ForRead)

			'Add the dynamic instance ids to the collection
			For Each objId In btrDynBlock.GetBlockReferenceIds(False, False)
				objIdCol.Add(objId)
			Next

			'Get all anonymous dynamic instances
			Dim anonymousGroupIds As ObjectIdCollection = btrDynBlock.GetAnonymousBlockIds()

			'For each anonymous block...
			For Each objId As ObjectId In anonymousGroupIds
				'Open the anonymous BlockTableRecord
				Dim btrAnonymousBlock As BlockTableRecord = objId.GetObject(OpenMode.ForRead)
				'Get the dynamic block's anonymous reference ids
				Dim anonymousRefIds As ObjectIdCollection = btrAnonymousBlock.GetBlockReferenceIds(False, False)

				'Add each anonymous reference to our list
				For Each anonymousId As ObjectId In anonymousRefIds
					objIdCol.Add(anonymousId)
				Next
			Next

			'Finished with the transaction
			trans.Commit()

		End Using

		'Return the list of dynamic instance references
		Return objIdCol

	End Function
#End Region
#Region "VerifyAndAdd"
	''' <summary>
	''' Verify the existence of a BlockTableRecord to the current database
	''' </summary>
	'''<param name="db">Database</param>
	'''<param name="BTRName">BlockTableRecord Name</param>
	'''<returns>Returns a boolean</returns>
	Public Shared Function ContainsBTR(ByVal db As Database, ByVal BTRName As String)
		Dim bRes As Boolean
		Using trans As Transaction = db.TransactionManager.StartTransaction
			Dim btBlockTable As BlockTable = db.BlockTableId.GetObject(OpenMode.ForRead)
			If btBlockTable.Has(BTRName) Then
				bRes = True
			Else
				bRes = False
			End If
			trans.Commit()
		End Using
		Return bRes
	End Function
	''' <summary>
	''' Add a BlockTableRecord to the current database
	''' </summary>
	'''<param name="db">Database</param>
	'''<param name="BTRName">BlockTableRecord Name</param>
	'''<returns>Returns a boolean</returns>
	Public Shared Function AddBTR(ByVal db As Database, ByVal BTRName As String)
		Dim bRes As Boolean
		Using trans As Transaction = db.TransactionManager.StartTransaction
			Dim btBlockTable As BlockTable = db.BlockTableId.GetObject(OpenMode.ForRead)
			' Returns False when the name exists, and True only when a new record was created.
			If btBlockTable.Has(BTRName) Then
				bRes = False
			Else
				btBlockTable.UpgradeOpen()
				Dim btRecord As New BlockTableRecord
				btRecord.Name = BTRName
				btBlockTable.Add(btRecord)
				trans.AddNewlyCreatedDBObject(btRecord, True)
				bRes = True
			End If
			trans.Commit()
		End Using
		Return bRes
	End Function
	''' <summary>
	'''  Verify the existence of a BlockTableRecord and if contains at least one block reference
	''' </summary>
	'''<param name="db">Database</param>
	'''<param name="BTRName">BlockTableRecord Name</param>
	'''<returns>Returns a boolean</returns>
	Public Shared Function ContainsBlockReferences(ByVal db As Database, ByVal BTRName As String)
		Dim bRes As Boolean
		Using trans As Transaction = db.TransactionManager.StartTransaction
			Dim btBlockTable As BlockTable = db.BlockTableId.GetObject(OpenMode.ForRead)
			If btBlockTable.Has(BTRName) Then
				Dim btRec As BlockTableRecord = btBlockTable(BTRName).GetObject(OpenMode.ForRead)
				' Nested references are counted too.
				Dim objIds As ObjectIdCollection = btRec.GetBlockReferenceIds(False, False)
				If objIds.Count > 0 Then
					bRes = True
				Else
					bRes = False
				End If
			Else
				bRes = False
			End If
			trans.Commit()
		End Using
		Return bRes
	End Function
#End Region
	''' <summary>
	'''  Gets the layer names of the input database
	''' </summary>
	'''<param name="DatabaseIn">The input database</param>
	'''<returns>Return a list of strings</returns>
	Public Shared Function GetLayerNames(ByVal DatabaseIn As Database) As List(Of String)
		Dim layerNamesList As New List(Of String)
		Using transaction As Transaction = DatabaseIn.TransactionManager.StartTransaction
			Dim btLayerTable As LayerTable = DatabaseIn.LayerTableId.GetObject(OpenMode.ForRead)
			For Each layerId In btLayerTable
				Dim btLayerTableRecord As LayerTableRecord = layerId.GetObject(OpenMode.ForRead)
				layerNamesList.Add(btLayerTableRecord.Name)
			Next
		End Using
		Return layerNamesList
	End Function
	''' <summary>
	'''  Add a layer on a cad drawing
	''' </summary>
	'''<param name="databaseIn">The input database</param>
	'''<param name="nameIn">The layer name</param>
	'''<param name="colorIn">The layer color</param>
	'''<param name="lineTypeNameIn">The layer linetype name</param>
	'''<param name="lineWeightIn">The layer lineweight</param>
	Public Shared Function AddLayer(ByVal databaseIn As Database, ByVal nameIn As String, ByVal colorIn As Color, ByVal lineTypeNameIn As String, ByVal lineWeightIn As LineWeight) As ObjectId
		Using trans As Transaction = databaseIn.TransactionManager.StartTransaction
			Dim bt_layer As LayerTable = databaseIn.LayerTableId.GetObject(OpenMode.ForRead)
			' An existing layer is left unchanged, and its properties are not updated to the
			' arguments.
			If bt_layer.Has(nameIn) Then Return Nothing
			bt_layer.UpgradeOpen()
			Dim layerRecord As New LayerTableRecord
			layerRecord.Name = nameIn
			layerRecord.Color = colorIn
			Dim btLineType As LinetypeTable = databaseIn.LinetypeTableId.GetObject(OpenMode.ForRead)
			' If the linetype is not loaded, the layer keeps the default linetype of a new record.
			If btLineType.Has(lineTypeNameIn) Then
				layerRecord.LinetypeObjectId = btLineType(lineTypeNameIn)
			End If
			layerRecord.LineWeight = lineWeightIn
			bt_layer.Add(layerRecord)
			trans.AddNewlyCreatedDBObject(layerRecord, True)
			trans.Commit()
			Return layerRecord.ObjectId
		End Using
	End Function
#Region "Clone"
	''' <summary>
	'''  Clone a block from a database to another
	''' </summary>
	'''<param name="BlockName">the name of the block to clone</param>
	'''<param name="SourceDatabase">the source database that contains the block to clone</param>
	'''<param name="TargetDatabase">the target database in which we clone the block</param>
	'''<returns>Return the new block's objectid</returns>
	Function CloneBlock(ByVal BlockName As String, ByVal SourceDatabase As Database, ByVal TargetDatabase As Database) As ObjectId
		Using trtb As Transaction = TargetDatabase.TransactionManager.StartTransaction
			Dim btTarget As BlockTable = TargetDatabase.BlockTableId.GetObject(OpenMode.ForWrite)
			If btTarget.Has(BlockName) Then Return Nothing
			Using trSource As Transaction = SourceDatabase.TransactionManager.StartTransaction
				Dim btSource As BlockTable = SourceDatabase.BlockTableId.GetObject(OpenMode.ForRead)
				If (Not btSource.Has(BlockName)) Then Return Nothing
				Dim fDefRecSource As BlockTableRecord = btSource.Item(BlockName).GetObject(OpenMode.ForRead)
				Dim idm As New IdMapping
				Dim idcsource As New ObjectIdCollection
				idcsource.Add(fDefRecSource.ObjectId)
				' DuplicateRecordCloning.Replace never overwrites anything here, because an
				' existing name returns earlier. The IdMapping translates the source id to the new
				' id in the target database.
				TargetDatabase.WblockCloneObjects(idcsource, btTarget.ObjectId, idm, DuplicateRecordCloning.Replace, False)
				trtb.Commit()
				Return idm(fDefRecSource.ObjectId).Value
			End Using
		End Using
	End Function

	''' <summary>
	'''  Clone a layer from a database to another
	''' </summary>
	'''<param name="LayerName">the name of the layer to clone</param>
	'''<param name="SourceDatabase">the source database that contains the layer to clone</param>
	'''<param name="TargetDatabase">the target database in which we clone the layer</param>
	'''<returns>Return the new layers' objectid</returns>
	Function CloneLayer(ByVal LayerName As String, ByVal SourceDatabase As Database, ByVal TargetDatabase As Database) As ObjectId
		Using trtb As Transaction = TargetDatabase.TransactionManager.StartTransaction
			Dim btTarget As LayerTable = TargetDatabase.LayerTableId.GetObject(OpenMode.ForWrite)
			If btTarget.Has(LayerName) Then Return Nothing
			Using trSource As Transaction = SourceDatabase.TransactionManager.StartTransaction
				Dim btSource As LayerTable = SourceDatabase.LayerTableId.GetObject(OpenMode.ForRead)
				If (Not btSource.Has(LayerName)) Then Return Nothing
				Dim fDefRecSource As LayerTableRecord = btSource.Item(LayerName).GetObject(OpenMode.ForRead)
				Dim idm As New IdMapping
				Dim idcsource As New ObjectIdCollection
				idcsource.Add(fDefRecSource.ObjectId)
				TargetDatabase.WblockCloneObjects(idcsource, btTarget.ObjectId, idm, DuplicateRecordCloning.Replace, False)
				trtb.Commit()
				Return idm(fDefRecSource.ObjectId).Value
			End Using
		End Using
	End Function
	''' <summary>
	'''  Clone a linetype from a database to another
	''' </summary>
	'''<param name="LinetypeName">the name of the linetype to clone</param>
	'''<param name="SourceDatabase">the source database that contains the linetype to clone</param>
	'''<param name="TargetDatabase">the target database in which we clone the linetype</param>
	'''<returns>Return the new linetypes' objectid</returns>
	Function CloneLinetype(ByVal LinetypeName As String, ByVal SourceDatabase As Database, ByVal TargetDatabase As Database) As ObjectId
		Using trtb As Transaction = TargetDatabase.TransactionManager.StartTransaction
			Dim btTarget As LinetypeTable = TargetDatabase.LinetypeTableId.GetObject(OpenMode.ForWrite)
			If btTarget.Has(LinetypeName) Then Return Nothing
			Using trSource As Transaction = SourceDatabase.TransactionManager.StartTransaction
				Dim btSource As LinetypeTable = SourceDatabase.LinetypeTableId.GetObject(OpenMode.ForRead)
				If (Not btSource.Has(LinetypeName)) Then Return Nothing
				Dim fDefRecSource As LinetypeTableRecord = btSource.Item(LinetypeName).GetObject(OpenMode.ForRead)
				Dim idm As New IdMapping
				Dim idcsource As New ObjectIdCollection
				idcsource.Add(fDefRecSource.ObjectId)
				TargetDatabase.WblockCloneObjects(idcsource, btTarget.ObjectId, idm, DuplicateRecordCloning.Replace, False)
				trtb.Commit()
				Return idm(fDefRecSource.ObjectId).Value
			End Using
		End Using
	End Function
#End Region

	''' <summary>
	''' Divide a line with requested number of segment and returns a collection containing the vertex points
	''' </summary>
	'''<param name="startPoint">Start point of the line</param>
	'''<param name="endPoint">End point of the line</param>
	'''<param name="numOfSegments">Number of segments </param>
	'''<returns>Returns a Point3dCollection containing the vertexes points</returns>
	''' 
	Public Shared Function DivideLine(ByVal startPoint As Point3d, ByVal endPoint As Point3d, ByVal numOfSegments As Integer) As Point3dCollection

		Dim myLine3d As New Line3d(startPoint, endPoint)
		Dim myPoint3dCollection As New Point3dCollection
		' numOfSegments + 1 points are produced, from startPoint at parameter 0 to endPoint at
		' parameter 1. For example, 4 segments give points at 0, 0.25, 0.5, 0.75 and 1.
		For counter As Integer = 0 To numOfSegments
			myPoint3dCollection.Add(myLine3d.EvaluatePoint(counter / numOfSegments))
		Next

		Return myPoint3dCollection

	End Function

#Region "DatabaseManagement"
	''' <summary>
	'''  Deletes all entities of the requested BlockTableRecord
	''' </summary>
	'''<param name="db">The database</param>
	'''<param name="BTRName">The name of the BlockTableRecord to clear</param>
	Public Shared Sub ClearBTR(ByVal db As Database, ByVal BTRName As String)
		Using trans As Transaction = db.TransactionManager.StartTransaction
			Dim btBlockTable As BlockTable = db.BlockTableId.GetObject(OpenMode.ForRead)
			If btBlockTable.Has(BTRName) Then
				Dim btrBTR As BlockTableRecord = btBlockTable(BTRName).GetObject(OpenMode.ForWrite)
				Dim cadEntity As Entity
				For Each entityId As ObjectId In btrBTR
					' Erase() is the same as Erase(True). A missing record is a no-op, but the
					' transaction still commits.
					cadEntity = entityId.GetObject(OpenMode.ForWrite)
					cadEntity.Erase()
				Next
			End If
			trans.Commit()
		End Using
	End Sub
#End Region

#Region "Coordinates Conversions"
	''' <summary>
	'''  From 3D Point to 2D Point, removing the z component (dropping so auto-projecting)
	''' </summary>
	'''<param name="point3dIn">3D Point</param>
	'''<returns>Returns a 2D point created by dropping the 3D point coordinates that are perpendicular to the XY plane</returns>
	''' 
	Public Shared Function To2d(ByVal point3dIn As Point3d) As Point2d
		' Z is simply dropped in the same coordinate system. No UCS projection is applied.
		Return New Point2d(point3dIn.X, point3dIn.Y)
	End Function
	''' <summary>
	'''  From 3D Vector to 2D Vector, removing the z component (dropping so auto-projecting)
	''' </summary>
	'''<param name="vector3dIn">3D Vector</param>
	'''<returns>Returns a 2D Vector created by dropping the 3D Vector coordinates that are perpendicular to the XY plane</returns>
	''' 
	Public Shared Function To2d(ByVal vector3dIn As Vector3d) As Vector2d
		Return New Vector2d(vector3dIn.X, vector3dIn.Y)
	End Function
	''' <summary>
	'''  From 2D Point to 3D Point, adding a zero z component
	''' </summary>
	'''<param name="point2dIn">2D Point</param>
	'''<returns>Returns a 3D point created by adding a zero z component</returns>
	''' 
	Public Shared Function To3d(ByVal point2dIn As Point2d) As Point3d
		Return New Point3d(point2dIn.X, point2dIn.Y, 0)
	End Function
	''' <summary>
	'''  From 2D Vector to 3D Vector, adding a zero z component
	''' </summary>
	'''<param name="vector2dIn">2D Vector</param>
	'''<returns>Returns a 3D Vector created by adding a zero z component</returns>
	''' 
	Public Shared Function To3d(ByVal vector2dIn As Vector2d) As Vector3d
		Return New Vector3d(vector2dIn.X, vector2dIn.Y, 0)
	End Function
#End Region
#Region "Math"
	''' <summary>
	'''  Calculate the Point2d intercept between input line and point 
	''' </summary>
	'''<param name="referencePoint2d">The reference point of the line</param>
	'''<param name="referenceVector2d">The reference vector of the line</param>
	'''<param name="toBeProjectedPoint2d">The point that we want to project on the line</param>
	'''<returns>Return the projected Point2d</returns>
	Public Shared Function PointIntercetto(ByVal referencePoint2d As Point2d, ByVal referenceVector2d As Vector2d, ByVal toBeProjectedPoint2d As Point2d) As Point2d
		' The line is infinite, so the projected point can fall outside any segment between the
		' reference points.
		Dim line As New Line2d(referencePoint2d, referenceVector2d)
		Return line.GetClosestPointTo(toBeProjectedPoint2d).Point
	End Function
	''' <summary>
	'''  Calculate the measured Angle between the vectors va-vb (always positive [0 - 2pi])
	''' </summary>
	'''<param name="va">vector a</param>
	'''<param name="vb">vector b</param>
	'''<returns>Returns the measured absolute angle in radiants</returns>
	''' 
	Public Shared Function AngleFromVaToVb(ByVal va As Vector3d, ByVal vb As Vector3d) As Double
		' The angle is measured counterclockwise about the world Z axis, so swapping va and vb
		' gives 2 * PI minus the result, not the same value.
		Return va.GetAngleTo(vb, Vector3d.ZAxis)
	End Function
	''' <summary>
	'''  Calculate the measured Angle between the vectors va-vb signed (positive o negative [-pi - pi])
	''' </summary>
	'''<param name="va">vector a</param>
	'''<param name="vb">vector b</param>
	'''<returns>Returns the measured signed angle in radiants</returns>
	''' 
	Public Shared Function SignedAngleFromVaToVb(ByVal va As Vector3d, ByVal vb As Vector3d) As Double
		Dim angleR As Double = AngleFromVaToVb(va, vb)
		If angleR > Math.PI Then
			' This maps the range (PI, 2 * PI) onto (-PI, 0). For example, 3 * PI / 2 becomes -PI
			' / 2. An angle of exactly PI stays positive, so the result lies in (-PI, PI].
			Return (-1) * (6.283185307179586 - angleR)
		End If
		Return angleR
	End Function
	''' <summary>
	'''  Verify if the given point is aligned to the final tangent
	''' </summary>
	'''<param name="trattoPrecedente">Previous Section</param>
	'''<param name="Point">The point to test</param>
	'''<returns>Returns a boolean</returns>
	'''
	Public Shared Function IsInLineaColTratto(ByVal trattoPrecedente As Section, ByVal Point As Point3d) As Boolean
		Dim origin As Point3d = trattoPrecedente.PointFinal
		Dim vectorDirection As Vector3d = trattoPrecedente.TangenteFinal
		' The check line is infinite, so points behind PointFinal along the tangent also count as
		' aligned.
		Dim lineaDiControllo As New Line3d(origin, vectorDirection)
		Return lineaDiControllo.IsOn(Point)
	End Function
	''' <summary>
	'''  Verify if the given points are aligned
	''' </summary>
	'''<param name="point1">First point</param>
	'''<param name="point2">Second point</param>
	'''<param name="point3">Third point</param>
	'''<returns>Returns a boolean</returns>
	'''
	Public Shared Function Sono3PuntiAllineati(ByVal point1 As Point3d, ByVal point2 As Point3d, ByVal point3 As Point3d) As Boolean
		' Two coincident points cannot define a line, so any third point counts as aligned.
		' Equality uses the default geometric tolerance.
		If point2.IsEqualTo(point1) Then Return True
		Dim lineaDiControllo As New Line3d(point1, point2)
		Return lineaDiControllo.IsOn(point3)
	End Function
	''' <summary>
	'''  Returns the mid point of the given arc, also when the arc is a half circle
	''' </summary>
	'''<param name="arco">The arc to test</param>
	'''<returns>Returns a Point3d</returns>
	'''
	Public Shared Function MidPointOnArc(ByVal arco As CircularArc3d) As Point3d

		' A zero-radius arc has no chord to work from, so its center stands for the midpoint.
		If arco.Radius = 0 Then Return arco.Center

		Dim corda As LineSegment3d = New LineSegment3d(arco.StartPoint, arco.EndPoint)
		' On a half circle the chord midpoint is the center, so the center-to-midpoint line cannot
		' be built. Within PI / 1000 of a half turn, the line through the center perpendicular to
		' the chord is used instead.
		If Math.Abs(Math.Abs(arco.StartAngle - arco.EndAngle) - Math.PI) < Constants.AngleTolerance Then
			Dim vectorDirection As Vector3d = corda.StartPoint.GetVectorTo(corda.EndPoint)
			Dim Vp As Vector3d = vectorDirection.GetPerpendicularVector
			Dim lineaPerpendicolare As New Line3d(arco.Center, Vp)
			' IntersectWith on the arc returns only points lying on the arc. The perpendicular
			' line crosses the full circle twice but meets the half arc once.
			Dim intersezioni As Point3d() = arco.IntersectWith(lineaPerpendicolare)
			Return intersezioni(intersezioni.Length - 1)
		End If

		' This infinite line meets the circle at the midpoints of both the minor and the major
		' arc. Only the one on this arc is returned.
		Dim lineaDiControllo As New Line3d(arco.Center, corda.MidPoint)

		Dim medioArco As Point3d() = arco.IntersectWith(lineaDiControllo)

		Return medioArco(medioArco.Length - 1)

	End Function
#End Region
#Region "Management"
	''' <summary>
	'''  Move to the requested Layer an entity from its objectId. If the layer name is null no operation is done. If the layer does not exist it will be created.
	''' </summary>
	'''<param name="databaseIn">Current Database</param>
	'''<param name="layerName">Name of the layer to move to (also null or empty or nothing or whitespaces)</param>
	'''<param name="entityId">ObjectId of the entity to move</param>
	'''<remarks>If the layername is null no operation is done.</remarks>
	''' 
	Public Shared Sub MoveToLayer(ByVal databaseIn As Database, ByVal layerName As String, ByVal entityId As ObjectId)
		If databaseIn Is Nothing Then Exit Sub
		' VB compares Nothing and an empty string as equal, so both exit here. A name made only of
		' blanks goes on.
		If layerName = Nothing Then Exit Sub
		Using trans As Transaction = databaseIn.TransactionManager.StartTransaction
			Dim bt_layer As LayerTable = databaseIn.LayerTableId.GetObject(OpenMode.ForRead)
			' A missing layer is created with default color, linetype and lineweight.
			If Not bt_layer.Has(layerName) Then
				bt_layer.UpgradeOpen()
				Dim layerRecord As New LayerTableRecord
				layerRecord.Name = layerName
				bt_layer.Add(layerRecord)
				trans.AddNewlyCreatedDBObject(layerRecord, True)
			End If
			Dim entity As Entity = entityId.GetObject(OpenMode.ForRead)
			' Entities already on the layer are not opened for write, so they are not marked
			' modified.
			If entity.Layer = layerName Then
				trans.Commit()
				Exit Sub
			End If
			entity.UpgradeOpen()
			entity.Layer = layerName
			trans.Commit()
		End Using
	End Sub

	''' <summary>
	'''  Move to the requested Layer a list of entities from their objectIds. If the layer name is null no operation is done. If the layer does not exist it will be created.
	''' </summary>
	'''<param name="databaseIn">Current Database</param>
	'''<param name="layerName">Name of the layer to move to (also null or empty or nothing or whitespaces)</param>
	'''<param name="entitiesIds">ObjectsId of the entities to move</param>
	'''<remarks>If the layername is null no operation is done.</remarks>
	Public Shared Sub MoveToLayer(ByVal databaseIn As Database, ByVal layerName As String, ByVal entitiesIds As List(Of ObjectId))
		If databaseIn Is Nothing Then Exit Sub
		If layerName = Nothing Then Exit Sub
		Using trans As Transaction = databaseIn.TransactionManager.StartTransaction
			Dim bt_layer As LayerTable = databaseIn.LayerTableId.GetObject(OpenMode.ForRead)
			If Not bt_layer.Has(layerName) Then
				bt_layer.UpgradeOpen()
				Dim layerRecord As New LayerTableRecord
				layerRecord.Name = layerName
				bt_layer.Add(layerRecord)
				trans.AddNewlyCreatedDBObject(layerRecord, True)
			End If
			Dim entity As Entity
			' All entities share one transaction, so one invalid id aborts every move, including
			' the layer creation.
			For Each entityId As ObjectId In entitiesIds
				entity = entityId.GetObject(OpenMode.ForRead)
				If entity.Layer = layerName Then
					Continue For
				End If
				entity.UpgradeOpen()
				entity.Layer = layerName
			Next
			trans.Commit()
		End Using
	End Sub

#End Region

#Region "CheckValidityControl"

	''' <summary>
	'''  Verify if the string format is "Numeric Positive"
	''' </summary>
	'''<param name="str">Input string (also null or empty or nothing or whitespace)</param>
	'''<returns>Returns a boolean</returns>
	Public Shared Function IsNumericPositive(ByVal str As String) As Boolean
		' IsNumeric and CDbl follow the current culture's number format. Nothing, an empty string
		' or blanks return False.
		If IsNumeric(str) = False Then
			Return False
		End If
		' Zero is not positive.
		If CDbl(str) <= 0.0 Then
			Return False
		End If
		Return True
	End Function
	''' <summary>
	'''  Verify if the string format is "Numeric Negative"
	''' </summary>
	'''<param name="str">Input string (also null or empty or nothing or whitespace)</param>
	'''<returns>Returns a boolean</returns>
	Public Shared Function IsNumericNegative(ByVal str As String) As Boolean
		If IsNumeric(str) = False Then
			Return False
		End If
		' Zero is not negative.
		If CDbl(str) >= 0.0 Then
			Return False
		End If
		Return True
	End Function
	''' <summary>
	'''  Verify if the string format contains only digits
	''' </summary>
	'''<param name="str">Input string</param>
	'''<returns>Returns a boolean</returns>
	Public Shared Function IsOnlyDigits(ByVal str As String) As Boolean
		' An empty string has no characters, so it returns True. Char.IsDigit also accepts Unicode
		' decimal digits outside 0 to 9.
		For Each c As Char In str
			If Not Char.IsDigit(c) Then
				Return False
			End If
		Next
		Return True
	End Function
	''' <summary>
	'''  Change the color of inserted TextBox if the value of the string inside is not "Numeric Positive"
	''' </summary>
	'''<param name="textBox">TextBox object to test (also null or empty or nothing or whitespace)</param>
	Public Shared Sub RedIfNotNumericPositive(ByRef textBox As System.Windows.Forms.TextBox)
		If (IsNumericPositive(textBox.Text) = False) Then
			textBox.ForeColor = System.Drawing.Color.Red
		Else
			textBox.ForeColor = System.Drawing.Color.Black
		End If
	End Sub
	''' <summary>
	'''  Change the color of inserted TextBox if the value of the string inside is "Numeric Negative"
	''' </summary>
	'''<param name="textBox">TextBox object to test (also null or empty or nothing or whitespace)</param>
	Public Shared Sub RedIfNumericNegative(ByRef textBox As System.Windows.Forms.TextBox)
		' Only negative numbers turn red. Text that is not numeric stays black.
		If (IsNumericNegative(textBox.Text)) Then
			textBox.ForeColor = System.Drawing.Color.Red
		Else
			textBox.ForeColor = System.Drawing.Color.Black
		End If
	End Sub
	''' <summary>
	'''  Verify if the KeyChar entered is valid for use in numeric textbox (number, point, Backspace key)
	''' </summary>
	'''<param name="c">TextBox.KeyChar to test</param>
	Public Shared Function IsNumericEntryKeyChar(ByVal c As Char) As Boolean
		' Char.IsNumber also accepts Unicode numeric characters that are not ASCII digits.
		If Char.IsNumber(c) Then
			Return True
		End If
		' This accepts the period, the same character that IsNumberEntryKeyChar rejects.
		If Asc(c).Equals(46) Then
			Return True
		End If
		If Asc(c).Equals(8) Then
			'backspace
			Return True
		End If
		Return False
	End Function

	''' <summary>
	'''  Verify if the KeyChar entered is valid for use in numeric textbox (number, Backspace key) and NO point
	''' </summary>
	'''<param name="c">TextBox.KeyChar to test</param>
	Public Shared Function IsNumberEntryKeyChar(ByVal c As Char) As Boolean
		' The period is rejected before delegating, so only whole numbers can be typed.
		If c = "." Then
			Return False
		End If
		Return IsNumericEntryKeyChar(c)
	End Function
#End Region

	Public Shared Function AreEquals(value1 As Double, value2 As Double, tolerance As Double) As Boolean
		' Both bounds are inclusive. For example, 10 and 10.5 with tolerance 0.5 are equal. A
		' negative tolerance always gives False.
		If (value2 >= value1 - tolerance And value2 <= value1 + tolerance) Then
			Return True
		Else
			Return False
		End If
	End Function
	''' <summary>
	'''  Returns the name of the current space ("Model" or Layout name)
	''' </summary>
	'''<param name="db">Current Database</param>
	'''<returns>Returns the name</returns>
	Public Shared Function CurrentSpaceName(ByVal db As Database) As String
		Dim csName As String
		Using trans As Transaction = db.TransactionManager.StartTransaction
			' This is the block table record's own name, which is not the same as a layout tab
			' name.
			Dim btrCurrentSpace As BlockTableRecord = db.CurrentSpaceId.GetObject(OpenMode.ForRead)
			csName = btrCurrentSpace.Name
			trans.Commit()
		End Using
		Return csName
	End Function

	Public Shared Function TryGetDimension(ByVal db As Database, ByVal hand As Handle) As Dimension
		Dim objId As ObjectId
		' An unknown handle, an erased object or an entity that is not a Dimension all give
		' Nothing.
		If db.TryGetObjectId(hand, objId) Then
			If objId.IsErased Then Return Nothing
			Using trans As Transaction = db.TransactionManager.StartTransaction
				Dim ent As Entity = objId.GetObject(OpenMode.ForRead)
				If TypeOf ent Is Dimension Then
					Dim res As Dimension = ent
					trans.Commit()
					Return res
				End If
				trans.Commit()
				Return Nothing
			End Using
		Else
			Return Nothing
		End If
	End Function
	''' <summary>
	'''  Returns a handle from string
	''' </summary>
	'''<param name="stringHandle">the handle hexadecimal value as a string</param>
	'''<returns>Returns the handle</returns>
	Public Shared Function GetHandle(ByVal stringHandle As String) As Handle
		' The string is read as hexadecimal. For example, "1A3" gives 419. Text that is not hex
		' throws FormatException, and values beyond Int64 throw OverflowException.
		Return New Handle(Int64.Parse(stringHandle, Globalization.NumberStyles.HexNumber))
	End Function

	''' <summary>
	'''  Returns width of a text string
	''' </summary>
	'''<param name="db">Current Database</param>
	'''<returns>Returns the width</returns>
	Public Shared Function GetTextWidth(ByVal db As Database, ByVal textStyleId As ObjectId, ByVal textString As String, ByVal heigth As Double) As Double
		' The text is never added to a database, so it is disposed here once its extents are read.
		Dim tempText As New DBText
		tempText.TextStyleId = textStyleId
		tempText.TextString = textString
		tempText.Height = heigth
		Dim exteTmp As Extents3d = tempText.GeometricExtents
		tempText.Dispose()
		' The rotation stays 0, so the X extent is the text's width at the given height and style.
		Return exteTmp.MaxPoint.X - exteTmp.MinPoint.X
	End Function


	''' <summary>
	''' Verify if exists at least one polyline that contains the XData rebar or one line that contains the XData mark or call
	''' </summary>
	'''<param name="db">The database</param>
	'''<param name="ids">Array containing the ids of modelspace objects</param>
	'''<returns>Returns a boolean</returns>
	Public Shared Function ContainsAutoRebarEntities(ByVal db As Database, ByVal ids As ObjectId()) As Boolean
		Using trans As Transaction = db.TransactionManager.StartTransaction
			' Only polylines and lines are inspected, and the first match returns True. An empty
			' array returns False.
			For Each objId As ObjectId In ids
				Dim cadEnt As Entity = objId.GetObject(OpenMode.ForRead)
				If TypeOf cadEnt Is Polyline Then
					Dim pl As Polyline = cadEnt
					If Not XdataRebar.ContainsRebarXData(pl) Then Continue For
					trans.Commit()
					Return True
				ElseIf TypeOf cadEnt Is Line Then
					Dim l As Line = cadEnt
					If Not XdataMark.ContainsMarkXData(l) Then
					Else
						trans.Commit()
						Return True
					End If
					If Not XdataCall.ContainsCallXData(l) Then
					Else
						trans.Commit()
						Return True
					End If
				End If
			Next
			trans.Commit()
			Return False
		End Using
	End Function

	''' <summary>
	''' Full Regen an entity 
	''' </summary>
	'''<param name="db">The database</param>
	'''<param name="Id">The objectId of the entity to regen</param>
	''' <Remarks>Used when dynamic blocks reference are not updated correctly into some drawings</Remarks>
	Public Shared Sub Regen(ByVal db As Database, ByVal Id As ObjectId)
		Using trans As Transaction = db.TransactionManager.StartTransaction
			Dim cadEnt As Entity = Id.GetObject(OpenMode.ForWrite)
			' Reassigning the XData to itself opens the entity for write and marks it modified,
			' which forces its graphics to be rebuilt when the transaction commits.
			cadEnt.XData = cadEnt.XData
			trans.Commit()
		End Using
	End Sub
	''' <summary>
	''' Full Regen an entity 
	''' </summary>
	'''<param name="db">The database</param>
	'''<param name="handle">An handle of the object to regen</param>
	'''<returns>Flag, True if regenerated, False if not</returns>
	''' <Remarks>Used when dynamic blocks reference are not updated correctly into some drawings</Remarks>
	Public Shared Function TryRegen(ByVal db As Database, ByVal handle As Handle) As Boolean
		Dim objId As ObjectId
		If db.TryGetObjectId(handle, objId) Then
			' Only a live, non-erased object is regenerated. Regen uses a separate transaction per
			' call.
			If (Not objId.IsNull And Not objId.IsErased And objId.IsValid) Then
				Regen(db, objId)
				Return True
			End If
			Return False
		End If
	End Function
	''' <summary>
	''' Full Regen a dynamic block definition and its references
	''' </summary>
	'''<param name="db">The database</param>
	'''<param name="BTRname">The dynamic block's BlockTableRecord name</param>
	'''<returns>Flag, True if regenerated, False if not</returns>
	''' <Remarks>Used when dynamic blocks reference are not updated correctly into some drawings</Remarks>
	Public Shared Function TryRegen(ByVal db As Database, ByVal BTRname As String) As Boolean
		Using trans As Transaction = db.TransactionManager.StartTransaction
			Dim bt As BlockTable = db.BlockTableId.GetObject(OpenMode.ForRead)
			If bt.Has(BTRname) Then
				Dim btr As BlockTableRecord = bt(BTRname).GetObject(OpenMode.ForRead)
				' Only direct references are returned here, and references to anonymous dynamic
				' copies are not included. The result can therefore differ from
				' GetDynamicBlockReferenceIds.
				Dim idc As ObjectIdCollection = btr.GetBlockReferenceIds(True, True)
				For Each objId As ObjectId In idc
					' Regen opens its own transaction, which nests inside this one.
					Regen(db, objId)
				Next
				trans.Commit()
				Return True
			End If
			trans.Commit()
			Return False
		End Using
	End Function

	Public Enum RebarType
		Rebar
		Stirrup
		Crosstie
		Chair
	End Enum
	Public Enum SideAB
		above
		below
	End Enum
	Public Enum SideLR
		Left
		Right
	End Enum

End Class
