' Watches for objects changed during a command and, when the command ends, regenerates the objects
' that their extended data links to. Modified ids are queued in a first list. At command end, each
' queued polyline, line or dimension with matching xdata has its linked handles regenerated. Rebar
' and dimension links also raise a private event that queues the linked ids in a second list,
' which is processed next, so one further level of updates follows.
Imports AcApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Public Class AutoRebarEvents
	''' <summary>
	''' Ids changed directly during the current command; the Contains check keeps each id once.
	''' </summary>
	Private m_modifiedIdsLevel1 As New ObjectIdCollection
	''' <summary>
	''' Ids reached through rebar or dimension links, queued by the private event while the first
	''' list is processed.
	''' </summary>
	Private m_modifiedIdsLevel2 As New ObjectIdCollection

	Friend Sub New()
		AddEventHandlers()
	End Sub

	Private Sub AddEventHandlers()

		AddHandler AcApp.DocumentManager.DocumentCreated, AddressOf OnDocumentCreated
		' Only the document active at construction is hooked here; documents created later get the
		' same handlers from OnDocumentCreated.
		With AcApp.DocumentManager.MdiActiveDocument
			AddHandler .CommandEnded, AddressOf OnCommandEnded
			With .Database
				AddHandler .ObjectModified, AddressOf OnObjectModifiedLevel1
			End With
		End With
		AddHandler Me.ObjectModifiedLevel2, AddressOf OnObjectModifiedLevel2
	End Sub

	Private Sub OnDocumentCreated(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)

		With e.Document
			AddHandler .CommandEnded, AddressOf OnCommandEnded
			With .Database
				AddHandler .ObjectModified, AddressOf OnObjectModifiedLevel1
			End With
		End With
		AddHandler Me.ObjectModifiedLevel2, AddressOf OnObjectModifiedLevel2
	End Sub

	Private Sub OnCommandEnded(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs)
		' Uses the working database, not the database of the document that raised the event.
		Dim db = HostApplicationServices.WorkingDatabase
		For Each id As ObjectId In m_modifiedIdsLevel1
			UpdateLinkedHandles(db, id)
		Next
		' Cleared after the loop, so the next command starts with an empty queue.
		m_modifiedIdsLevel1.Clear()
		For Each id As ObjectId In m_modifiedIdsLevel2
			UpdateLinkedHandles(db, id)
		Next
		m_modifiedIdsLevel2.Clear()
	End Sub

	Private Sub OnObjectModifiedLevel1(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.DatabaseServices.ObjectEventArgs)
		Dim id As ObjectId = e.DBObject.Id
		If Not m_modifiedIdsLevel1.Contains(id) Then
			m_modifiedIdsLevel1.Add(id)
		End If
	End Sub

	Private Sub OnObjectModifiedLevel2(ByVal id As ObjectId)
		If Not m_modifiedIdsLevel2.Contains(id) Then
			m_modifiedIdsLevel2.Add(id)
		End If
	End Sub

	Private Sub UpdateLinkedHandles(ByVal db As Database, ByVal id As ObjectId)
		' Skips ids whose object was erased or became invalid before the command ended.
		If Not id.IsNull AndAlso Not id.IsErased AndAlso id.IsValid Then
			' GetObject needs an active transaction. The object is only opened for read here, but
			' the regens of the linked objects are nested in it, so it is committed to keep them.
			Using tr As Transaction = db.TransactionManager.StartTransaction
				Dim obj As DBObject = id.GetObject(OpenMode.ForRead)
				If TypeOf obj Is Polyline Then
					Dim pl As Polyline = obj
					If XdataRebar.ContainsRebarXData(pl) Then UpdateObjectsLinkedToRebar(db, pl)

				ElseIf TypeOf obj Is Line Then
					Dim lin As Line = obj
					If XdataMark.ContainsMarkXData(lin) Then
						UpdateObjectsLinkedToMark(db, lin)
					ElseIf XdataCall.ContainsCallXData(lin) Then

					End If
				ElseIf TypeOf obj Is Dimension Then
					Dim dimen As Dimension = obj
					If XdataDimension.ContainsDimensionXData(dimen) Then UpdateObjectsLinkedToDimension(db, dimen)
				End If
				tr.Commit()

			End Using
		End If
	End Sub

	Private Sub UpdateObjectsLinkedToRebar(ByVal db As Database, ByVal pl As Polyline)
		Dim rebarData As New XdataRebar
		rebarData.Read(pl)
		For Each h In rebarData.LinkedHandles
			' The regen is tried for every handle, but only handles that resolve to an id in this
			' database are queued for the second pass.
			Utility.TryRegen(db, h)
			Dim id As ObjectId = ObjectId.Null
			If db.TryGetObjectId(h, id) Then
				RaiseEvent ObjectModifiedLevel2(id)
			End If
		Next
	End Sub

	''' <summary>
	''' Mark links are regenerated without raising the event, so updates end here.
	''' </summary>
	Private Sub UpdateObjectsLinkedToMark(ByVal db As Database, ByVal lin As Line)
		Dim markData As New XdataMark
		markData.Read(lin)
		For Each h In markData.LinkedHandles
			Utility.TryRegen(db, h)
		Next
	End Sub

	Private Sub UpdateObjectsLinkedToDimension(ByVal db As Database, ByVal dimen As Dimension)
		Dim dimensionData As New XdataDimension
		dimensionData.Read(dimen)
		For Each h In dimensionData.LinkedHandles
			Utility.TryRegen(db, h)
			Dim id As ObjectId = ObjectId.Null
			If db.TryGetObjectId(h, id) Then
				RaiseEvent ObjectModifiedLevel2(id)
			End If
		Next
	End Sub

	Private Event ObjectModifiedLevel2(ByVal id As ObjectId)


End Class
