' Replaces the LIST output for a SecBars entity. Its xdata is read, and the diameter and spacing
' are converted from the model unit into the units chosen in the current options. The text is then
' written to the active document's editor. The spacing mode decides whether the last line shows
' the spacing or the bar count.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports AcadApp = Autodesk.AutoCAD.ApplicationServices.Application

Imports zalranex.AutoRebar.SecBars

Public Class SecBarsPropertiesOverrule
    Inherits PropertiesOverrule

    Public Overrides Sub List(ByVal entity As Entity)
        '------ variables ------

        Dim text As String

        Dim reader As New XdataSecBars
        reader.Read(entity)

        text = ""
        text &= "         SecBars" & vbCrLf
        text &= "            Handle: " & entity.Handle.ToString & vbCrLf
        text &= "            Diameter = "
        text &= Units.Convert(reader.Diameter_ud, Options.Current.Units.ModelUnit, Options.Current.Units.RebarDiameterUnit)
        text &= " " & Options.Current.Units.RebarDiameterUnit.ToString
        text &= vbCrLf
        ' Only the fixed-spacing and fixed-number modes add a line. Any other mode leaves the text
        ' ending after the diameter line.
        Select Case reader.Mode
            Case SpacingMode.FixedSpacing
                text &= "            Spacing = "
                text &= Units.Convert(reader.Spacing_ud, Options.Current.Units.ModelUnit, Options.Current.Units.SpacingUnit).ToString
                text &= " " & Options.Current.Units.SpacingUnit.ToString
            Case SpacingMode.FixedNumber
                text &= "            Number of bars = "
                text &= reader.NumOfBars.ToString
        End Select

        ' The base List is never called, so this text stands in place of the default listing
        ' rather than being added to it.
        AcadApp.DocumentManager.MdiActiveDocument.Editor.WriteMessage(text)

    End Sub

    Public Overrides Function GetClassID(ByVal entity As DBObject) As Guid

        Return Nothing

    End Function

End Class
