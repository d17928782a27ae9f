' Stores and reloads the parameters of reinforcement drawing objects as AutoCAD XData, with one
' registered application name per object kind. The base class registers the names in the
' database's RegAppTable and packs a list of values into a result buffer through WriteXdata. Each
' derived class holds one kind's values as properties, writes them with Write, and unpacks them by
' position in Read. Entry 0 is the 1001 application name, so each index enum's value equals the
' array index. The names must be registered in a database before Write targets objects in it.
' Lists of linked handles come last, so Read works out their count from the buffer's length.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Public Class XdataAutoRebar
    ''' <summary>
    ''' Each constant is both the 1001 value that opens a buffer and the key passed to
    ''' GetXDataForApplication. Renaming one leaves data already stored under the old name
    ''' unreadable by Read.
    ''' </summary>
    Public Const XdataAppNameAutoRebar As String = "AReb.AutoRebar"
    Public Const XdataAppNameRebar As String = "AReb.Rebar"
    Public Const XdataAppNameMark As String = "AReb.Mark"
    Public Const XdataAppNameCall As String = "AReb.Call"
    Public Const XdataAppNameDimension As String = "AReb.Dimension"
    Public Const XdataAppNameSecBar As String = "AReb.SecBar"
    Public Const XdataAppNameSecBars As String = "AReb.SecBars"

    ''' <summary>
    ''' Registers all seven names, each in its own transaction, so a name already present is skipped
    ''' without affecting the others.
    ''' </summary>
    Public Shared Sub RegisterAutoRebarXdataAppNames(database As Database)
        Register(database, XdataAppNameAutoRebar)
        Register(database, XdataAppNameRebar)
        Register(database, XdataAppNameMark)
        Register(database, XdataAppNameCall)
        Register(database, XdataAppNameDimension)
        Register(database, XdataAppNameSecBar)
        Register(database, XdataAppNameSecBars)
    End Sub

    ''' <summary>
    ''' Adds one name to the RegAppTable if it is missing, which AutoCAD requires before XData under
    ''' that name can be attached to an object.
    ''' </summary>
    Private Shared Sub Register(databaseIn As Database, xdataAppName As String)

        Using tr As Transaction = databaseIn.TransactionManager.StartTransaction
            Dim rat As RegAppTable = tr.GetObject(databaseIn.RegAppTableId, OpenMode.ForRead)
            If Not (rat.Has(xdataAppName)) Then
                ' The table is opened for read and switched to write only when a record must be
                ' added, so repeat calls leave it untouched.
                rat.UpgradeOpen
                Dim ratr As New RegAppTableRecord
                ratr.Name = xdataAppName
                rat.Add(ratr)
                ' Hands the new record to the transaction, which then owns it and commits it with
                ' the table change.
                tr.AddNewlyCreatedDBObject(ratr, True)
            End If

            ' Commit runs in both branches; when the name already exists it only ends the read.
            tr.Commit
        End Using

    End Sub

    ''' <summary>
    ''' Finds the object by its handle string in db and assigns it the XData it already holds,
    ''' writing the same buffer back through a write-open object. If the handle does not resolve in
    ''' db, nothing happens.
    ''' </summary>
    Public Shared Sub RegenXdata(db As Database, handle As String)      'USEFUL AFTER COPY COMMAND
        Dim idObj As New ObjectId
        idObj = Nothing
        If db.TryGetObjectId(Utility.GetHandle(handle), idObj) Then
            Using t As Transaction = db.TransactionManager.StartTransaction
                Dim acEntity As DBObject
                ' ObjectId.GetObject works under the top transaction, here t, so the write-open
                ' object is closed when t ends.
                acEntity = idObj.GetObject(OpenMode.ForWrite)
                acEntity.XData = acEntity.XData
                t.Commit
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Replaces the object's XData under appName with the name followed by the fields, in the
    ''' order given, which must be the order Read expects. The object is opened for write in a
    ''' transaction of its own, so a caller may hold it open for read. Doubles are stored as 1040,
    ''' Integers as 1071, Booleans (as 1 or 0) and enumerations as 1070, a direction as a 1010
    ''' point, a handle or each handle of a list as a 1000 hex string (a null handle gives "0")
    ''' and a string as 1000.
    ''' </summary>
    Protected Shared Sub WriteXdata(db As Database, id As ObjectId, appName As String, ParamArray fields As Object())
        ' Every buffer written here starts with the 1001 name, which is why index 0 of each Read
        ' array is the name and not a field.
        Dim rb As New ResultBuffer(New TypedValue(1001, appName))
        For Each field As Object In fields
            ' Branch order decides each value's group code: a Boolean is caught before the enum
            ' and Integer tests, and anything unmatched, such as a String, falls to the 1000
            ' branch. For example, fields (True, 2.5) give [1001 name, 1070 1, 1040 2.5].
            If TypeOf field Is Double Then
                rb.Add(New TypedValue(1040, field))
            ElseIf TypeOf field Is Boolean Then
                rb.Add(New TypedValue(1070, CShort(If(CBool(field), 1, 0))))
            ElseIf TypeOf field Is [Enum] Then
                ' An enumeration value is narrowed to a 16-bit Short, so its underlying value must
                ' fit that range.
                rb.Add(New TypedValue(1070, CShort(field)))
            ElseIf TypeOf field Is Integer Then
                rb.Add(New TypedValue(1071, field))
            ElseIf TypeOf field Is Vector3d Then
                ' Adding the vector to the origin gives a point with the same X, Y and Z, and Read
                ' rebuilds the vector from those coordinates. For example, vector (0,1,0) is
                ' stored as point (0,1,0).
                rb.Add(New TypedValue(1010, Point3d.Origin + DirectCast(field, Vector3d)))
            ElseIf TypeOf field Is Handle Then
                rb.Add(New TypedValue(1000, field.ToString))
            ElseIf TypeOf field Is List(Of Handle) Then
                ' Each handle becomes its own 1000 entry, so an empty list adds nothing. The list
                ' must be the last field so Read can count its entries from the end of the buffer.
                For Each h As Handle In DirectCast(field, List(Of Handle))
                    rb.Add(New TypedValue(1000, h.ToString))
                Next
            Else
                rb.Add(New TypedValue(1000, field))
            End If
        Next
        Using tr As Transaction = db.TransactionManager.StartTransaction
            Dim obj As DBObject = tr.GetObject(id, OpenMode.ForWrite)
            obj.XData = rb
            tr.Commit
        End Using
    End Sub
End Class

''' <summary>
''' Holds a call line's display options and its mark's handle; IndiceXdataCall values 1 to 7 match
''' the order in which Write passes the fields.
''' </summary>
Public Class XdataCall
    Inherits XdataAutoRebar
    Private Const numOfFixedFields As Integer = 7

    Public Property DisplayD As Boolean
    Public Property DisplayN As Boolean
    Public Property DisplayL As Boolean
    Public Property DisplayE As Boolean
    Public Property DisplayNotes As Boolean
    Public Property MarkHandle As Handle
    Public Property Scale As Double

    ''' <summary>
    ''' Reports whether the line carries call data without reading it; GetXDataForApplication yields
    ''' Nothing when the object has none under that name.
    ''' </summary>
    Public Shared Function ContainsCallXData(line As Line) As Boolean
        Dim rb As ResultBuffer = line.GetXDataForApplication(XdataAppNameCall)
        If rb Is Nothing Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Fills the properties and returns True, or returns False and leaves them unchanged when the
    ''' line has no call data.
    ''' </summary>
    Public Function Read(line As Line) As Boolean

        Dim rb As ResultBuffer = line.GetXDataForApplication(XdataAppNameCall)
        If rb Is Nothing Then
            Return False
        End If

        Dim values As TypedValue() = rb.AsArray()
        ' Each flag was stored as a 1070 Short of 1 or 0, and assigning it to a Boolean turns 1
        ' into True and 0 into False.
        DisplayD = values(IndiceXdataCall.DisplayD).Value
        DisplayN = values(IndiceXdataCall.DisplayN).Value
        DisplayL = values(IndiceXdataCall.DisplayL).Value
        DisplayE = values(IndiceXdataCall.DisplayE).Value
        DisplayNotes = values(IndiceXdataCall.DisplayNotes).Value
        ' Handle.ToString produced a hex string, so it is parsed back as hexadecimal; for example,
        ' "2A" gives handle 42.
        MarkHandle = New Handle(Long.Parse(CStr(values(IndiceXdataCall.MarkHandle).Value), Globalization.NumberStyles.HexNumber))
        Scale = values(IndiceXdataCall.Scale).Value

        Return True
    End Function

    Public Sub Write(db As Database, id As ObjectId)
        WriteXdata(db, id, XdataAppNameCall, DisplayD, DisplayN, DisplayL, DisplayE, DisplayNotes, MarkHandle, Scale)
    End Sub

End Class

''' <summary>
''' The buffer holds only the application name followed by one hex string for each handle linked to
''' the dimension.
''' </summary>
Public Class XdataDimension
    Inherits XdataAutoRebar

    Public Property LinkedHandles As List(Of Handle)

    ''' <summary>
    ''' The list starts empty, so Write on a fresh instance stores only the name, and Read can clear
    ''' the list before refilling it.
    ''' </summary>
    Friend Sub New()
        LinkedHandles = New List(Of Handle)
    End Sub

    Public Shared Function ContainsDimensionXData(dimen As Dimension) As Boolean
        Dim rb As ResultBuffer = dimen.GetXDataForApplication(XdataAppNameDimension)
        If rb Is Nothing Then
            Return False
        End If

        Return True
    End Function

    Public Function Read(dimen As Dimension) As Boolean

        Dim rb As ResultBuffer = dimen.GetXDataForApplication(XdataAppNameDimension)
        If rb Is Nothing Then
            Return False
        End If

        Dim values As TypedValue() = rb.AsArray()
        ' Every entry after the name is a handle. For example, [name, "1F", "20"] gives 2 handles,
        ' while a buffer with only the name gives 0 and leaves the list empty after the Clear.
        Dim numOfHandles As Integer = values.Count() - 1
        LinkedHandles.Clear()
        For i As Integer = 1 To numOfHandles
            LinkedHandles.Add(Utility.GetHandle(CStr(values(i).Value)))
        Next

        Return True
    End Function

    Public Sub Write(db As Database, id As ObjectId)
        WriteXdata(db, id, XdataAppNameDimension, LinkedHandles)
    End Sub

End Class

''' <summary>
''' Mark data has 13 fixed values after the name, indexed by IndiceXdataMark, followed by any number
''' of linked handles.
''' </summary>
Public Class XdataMark
    Inherits XdataAutoRebar
    Private Const numOfFixedFields As Integer = 13

    Public Property MarkNumber As Integer
    Public Property RebarHandle1 As Handle
    Public Property IsVariable As Boolean
    Public Property RebarHandle2 As Handle
    Public Property Description As String
    Public Property Scale As Double
    Public Property n As Integer
    Public Property a As Integer
    Public Property b As Integer
    Public Property Spacing_ud As Double
    Public Property Extension_ud As Double
    Public Property IsconnectedToDimension As Boolean
    Public Property DimensionHandle As Handle
    Public Property LinkedHandles As List(Of Handle)

    Friend Sub New()
        LinkedHandles = New List(Of Handle)
    End Sub

    Public Shared Function ContainsMarkXData(line As Line) As Boolean
        Dim rb As ResultBuffer = line.GetXDataForApplication(XdataAppNameMark)
        If rb Is Nothing Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns False with the properties untouched when there is no mark data. Otherwise the buffer
    ''' must hold at least the 14 entries of the name and the fixed values, or the indexing below
    ''' throws.
    ''' </summary>
    Public Function Read(line As Line) As Boolean

        Dim rb As ResultBuffer = line.GetXDataForApplication(XdataAppNameMark)
        If rb Is Nothing Then
            Return False
        End If

        Dim values As TypedValue() = rb.AsArray()
        ' MarkNumber, n, a and b come back from 1071 entries, Description from a 1000 entry, and
        ' each flag from a 1070 Short.
        MarkNumber = values(IndiceXdataMark.MarkNumber).Value
        RebarHandle1 = New Handle(Long.Parse(CStr(values(IndiceXdataMark.RebarHandle1).Value), Globalization.NumberStyles.HexNumber))
        IsVariable = values(IndiceXdataMark.IsVariable).Value
        RebarHandle2 = New Handle(Long.Parse(CStr(values(IndiceXdataMark.RebarHandle2).Value), Globalization.NumberStyles.HexNumber))
        Description = values(IndiceXdataMark.Description).Value
        Scale = values(IndiceXdataMark.Scale).Value
        n = values(IndiceXdataMark.n).Value
        a = values(IndiceXdataMark.a).Value
        b = values(IndiceXdataMark.b).Value
        Spacing_ud = values(IndiceXdataMark.Spacing).Value
        IsconnectedToDimension = values(IndiceXdataMark.IsConnectedToDimension).Value
        Extension_ud = values(IndiceXdataMark.Extension).Value
        ' numOfFixedFields, 13, is the index that IndiceXdataMark gives DimensionHandle, the last
        ' fixed value.
        DimensionHandle = New Handle(Long.Parse(CStr(values(numOfFixedFields).Value), Globalization.NumberStyles.HexNumber))

        ' Indices 0 to 13 hold the name and the fixed values, and the rest are linked handles. For
        ' example, 16 entries give 2 handles, read from indices 14 and 15.
        Dim numOfHandles As Integer = values.Count() - 14
        LinkedHandles.Clear()
        For i As Integer = 1 To numOfHandles
            LinkedHandles.Add(Utility.GetHandle(CStr(values(numOfFixedFields + i).Value)))
        Next

        Return True
    End Function

    ''' <summary>
    ''' Follows IndiceXdataMark, where IsConnectedToDimension comes before Extension.
    ''' </summary>
    Public Sub Write(db As Database, id As ObjectId)
        WriteXdata(db, id, XdataAppNameMark, MarkNumber, RebarHandle1, IsVariable, RebarHandle2, Description, Scale, n, a, b,
                   Spacing_ud, IsconnectedToDimension, Extension_ud, DimensionHandle, LinkedHandles)
    End Sub

End Class

''' <summary>
''' Rebar polyline data: ten fixed values indexed by indiceXdataBarra, followed by the linked
''' handles.
''' </summary>
Public Class XdataRebar
    Inherits XdataAutoRebar
    Private Const numOfFixedFields As Integer = 10

    Public Property Diameter_ud As Double
    Public Property Modality As Rebar.Modality
    Public Property IncludeLocalDimensions As Boolean
    Public Property Scale As Double
    Public Property Direction As Vector3d
    Public Property Hide45 As Boolean
    Public Property Hide90 As Boolean
    Public Property Hide135 As Boolean
    Public Property SpecialEnd1Type As SpecialEnd.SpecialEndType
    Public Property SpecialEnd2Type As SpecialEnd.SpecialEndType
    Public Property LinkedHandles As List(Of Handle)

    Friend Sub New()
        LinkedHandles = New List(Of Handle)
    End Sub

    Public Shared Function ContainsRebarXData(polyline As Polyline) As Boolean
        Dim rb As ResultBuffer = polyline.GetXDataForApplication(XdataAppNameRebar)
        If rb Is Nothing Then
            Return False
        End If

        Return True
    End Function

    Public Function Read(polyline As Polyline) As Boolean

        Dim rb As ResultBuffer = polyline.GetXDataForApplication(XdataAppNameRebar)
        If rb Is Nothing Then
            Return False
        End If

        Dim values As TypedValue() = rb.AsArray()
        Diameter_ud = values(indiceXdataBarra.Diameter_ud).Value
        Modality = values(indiceXdataBarra.Modality).Value
        IncludeLocalDimensions = values(indiceXdataBarra.IncludeLocalDimensions).Value
        Scale = values(indiceXdataBarra.Scale).Value
        ' Direction was stored as a 1010 point, and its coordinates rebuild the vector.
        Dim directionPoint As Point3d = values(indiceXdataBarra.Direction).Value
        Me.Direction = New Vector3d(directionPoint.ToArray)
        Hide45 = values(indiceXdataBarra.Hide45).Value
        Hide90 = values(indiceXdataBarra.Hide90).Value
        Hide135 = values(indiceXdataBarra.Hide135).Value
        SpecialEnd1Type = values(indiceXdataBarra.SpecialEnd1).Value
        ' numOfFixedFields, 10, is the SpecialEnd2 index and the last fixed value.
        SpecialEnd2Type = values(numOfFixedFields).Value

        ' The name and the ten fixed values take indices 0 to 10. For example, 13 entries give 2
        ' handles, at indices 11 and 12.
        Dim numOfHandles As Integer = values.Count() - 11
        LinkedHandles.Clear()
        For i As Integer = 1 To numOfHandles
            LinkedHandles.Add(Utility.GetHandle(CStr(values(numOfFixedFields + i).Value)))
        Next

        Return True
    End Function

    ''' <summary>
    ''' Arguments keep the order of indiceXdataBarra, with LinkedHandles last so Read can count
    ''' them.
    ''' </summary>
    Public Sub Write(db As Database, id As ObjectId)
        WriteXdata(db, id, XdataAppNameRebar, Diameter_ud, Modality, IncludeLocalDimensions, Scale, Direction,
                   Hide45, Hide90, Hide135, SpecialEnd1Type, SpecialEnd2Type, LinkedHandles)
    End Sub

End Class

''' <summary>
''' Section-bar group data has four fixed values and no handle list, indexed by the nested
''' IndiceXdataSecBars.
''' </summary>
Public Class XdataSecBars
    Inherits XdataAutoRebar
    Private Const numOfFixedFields As Integer = 4

    ''' <summary>
    ''' Because the 1001 name sits at 0, each member's value is its array index in Read.
    ''' </summary>
    Public Enum IndiceXdataSecBars
        AppName         'THIS FIELD IS MANDATORY AND MUST BE THE FIRST
        Diameter
        Mode
        Spacing
        NumOfBars
    End Enum

    Public Property Diameter_ud As Double
    Public Property Mode As SecBars.SpacingMode
    Public Property Spacing_ud As Double
    Public Property NumOfBars As Integer

    Public Shared Function ContainsSecBarsXData(line As Line) As Boolean
        Dim rb As ResultBuffer = line.GetXDataForApplication(XdataAppNameSecBars)
        If rb Is Nothing Then
            Return False
        End If

        Return True
    End Function

    Public Function Read(line As Line) As Boolean

        Dim rb As ResultBuffer = line.GetXDataForApplication(XdataAppNameSecBars)
        If rb Is Nothing Then
            Return False
        End If

        Dim values As TypedValue() = rb.AsArray()
        Diameter_ud = values(IndiceXdataSecBars.Diameter).Value
        Mode = values(IndiceXdataSecBars.Mode).Value
        Spacing_ud = values(IndiceXdataSecBars.Spacing).Value
        ' NumOfBars is an Integer, so Write stored it as a 1071 entry.
        NumOfBars = values(IndiceXdataSecBars.NumOfBars).Value

        Return True
    End Function

    ''' <summary>
    ''' Arguments must keep the order of IndiceXdataSecBars.
    ''' </summary>
    Public Sub Write(db As Database, id As ObjectId)
        WriteXdata(db, id, XdataAppNameSecBars, Diameter_ud, Mode, Spacing_ud, NumOfBars)
    End Sub

End Class

''' <summary>
''' Single section bar on a DBPoint: the direction is stored as a 1010 point at index 1 and the
''' diameter as a 1040 at index 2.
''' </summary>
Public Class XdataSecBar
    Inherits XdataAutoRebar
    Private Const numOfFixedFields As Integer = 2

    Public Enum IndiceXdataSecBar
        AppName         'THIS FIELD IS MANDATORY AND MUST BE THE FIRST
        Direction
        Diameter
    End Enum

    Public Property Direction As Vector3d
    Public Property Diameter_ud As Double

    Public Shared Function ContainsSecBarXData(point As DBPoint) As Boolean
        Dim rb As ResultBuffer = point.GetXDataForApplication(XdataAppNameSecBar)
        If rb Is Nothing Then
            Return False
        End If

        Return True
    End Function
    Public Function Read(point As DBPoint) As Boolean

        Dim rb As ResultBuffer = point.GetXDataForApplication(XdataAppNameSecBar)
        If rb Is Nothing Then
            Return False
        End If

        Dim values As TypedValue() = rb.AsArray()
        ' Rebuilds the direction vector from the stored point's coordinates, as XdataRebar.Read
        ' does.
        Dim directionPoint As Point3d = values(IndiceXdataSecBar.Direction).Value
        Me.Direction = New Vector3d(directionPoint.ToArray)
        Diameter_ud = values(IndiceXdataSecBar.Diameter).Value
        Return True
    End Function

    Public Sub Write(db As Database, id As ObjectId)
        ' Direction first, then diameter, as IndiceXdataSecBar expects.
        WriteXdata(db, id, XdataAppNameSecBar, Direction, Diameter_ud)
    End Sub
End Class
