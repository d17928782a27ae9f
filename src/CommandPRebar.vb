' Turns an ordinary polyline into an AutoRebar rebar. It asks for a diameter, then takes the
' polyline from a single preselected polyline without rebar xdata or from a pick. An XdataRebar
' filled from the current options is written to the polyline, which is then moved to the rebar
' layer. The diameter is asked first, so a cancelled diameter leaves the drawing untouched.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices

''' <summary>
''' Class for the command PRebar.
''' </summary>
Public Class CommandPRebar
    Public Shared Sub run()

        'Get the current document
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument

        'Check for valid layers, create new ones if necessary
        Call AutoRebarLayers.ControllaTutti(doc.Database)

        'Overruling?
        Dim isOverruling As Boolean = Options.Current.Rebar.IsOverruling

        ' diameter
        Dim diam_ud As Double
        Dim diameterResult As PromptDoubleResult = EditorAutoRebar.GetDiameter_rebarUnit(Utility.RebarType.Rebar)

        If diameterResult.Status <> PromptStatus.OK Then
            Exit Sub
        Else
            ' The diameter is kept in model units, converted from the rebar diameter unit in which
            ' it was typed.
            diam_ud = Units.Convert(diameterResult.Value, Options.Current.Units.RebarDiameterUnit, Options.Current.Units.ModelUnit)

        End If

        'Preselect
        Dim polylineId As ObjectId
        Dim selected As Boolean = False
        Dim selectionResult As PromptSelectionResult = doc.Editor.SelectImplied
        If selectionResult.Status = PromptStatus.OK Then
            If selectionResult.Value.Count = 1 Then
                Using trx = doc.TransactionManager.StartTransaction
                    Dim obj As Entity = selectionResult.Value(0).ObjectId.GetObject(OpenMode.ForRead)
                    If TypeOf obj Is Polyline Then
                        ' A preselected polyline that already is a rebar is not converted again;
                        ' the user is asked to pick a polyline instead.
                        If XdataRebar.ContainsRebarXData(obj) Then
                            '' è già un rebar
                            selected = False
                        Else
                            selected = True
                            polylineId = obj.Id
                        End If
                    End If
                    trx.Commit()
                End Using
            End If
        End If


        If Not selected Then
            'Select object
            Dim rebarResult As PromptEntityResult = EditorAutoRebar.GetCleanPolyline()
            If rebarResult.Status <> PromptStatus.OK Then
                Exit Sub
            Else
                selected = True
                polylineId = rebarResult.ObjectId
            End If
        End If


        'convert object in rebar
        If selected Then

            ' The xdata is filled from the current options; the application names are registered
            ' before it is written, since AutoCAD stores xdata only under a registered application
            ' name.
            Dim rebarData As New XdataRebar
            rebarData.Diameter_ud = diam_ud
            ' The direction is the UCS X axis in world terms: the world X axis turned about Z by
            ' the UCS angle, so an angle of π/2 gives the world Y axis.
            rebarData.Direction = Vector3d.XAxis.RotateBy(Utility.UcsAngle(doc), Vector3d.ZAxis)
            rebarData.Hide45 = Options.Current.LocalDimension.Hide45
            rebarData.Hide90 = Options.Current.LocalDimension.Hide90
            rebarData.Hide135 = Options.Current.LocalDimension.Hide135
            rebarData.IncludeLocalDimensions = Options.Current.Rebar.IncludeLocalDimensions
            rebarData.Modality = Options.Current.Rebar.Modality
            rebarData.Scale = Options.Current.Scale
            ' A converted polyline starts with no special end on either side.
            rebarData.SpecialEnd1Type = SpecialEnd.SpecialEndType.None
            rebarData.SpecialEnd2Type = SpecialEnd.SpecialEndType.None


            'registro alias
            XdataAutoRebar.RegisterAutoRebarXdataAppNames(doc.Database)

            'apporto modifiche
            rebarData.Write(doc.Database, polylineId)


            'cambio layer
            Using trx = doc.TransactionManager.StartTransaction
                ' The polyline is opened for write only here, after Write has stored the rebar
                ' xdata, to move it onto the rebar layer.
                Dim poly As Polyline = polylineId.GetObject(OpenMode.ForWrite)
                poly.Layer = AutoRebarLayers.BarreDinamiche.Name
                trx.Commit()
            End Using
        End If
ExitCommand: ' esce

    End Sub

End Class
