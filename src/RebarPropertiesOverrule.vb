' On LIST, looks up the Rebar for the polyline in the active document's database. It prints the
' handle, diameter, cross section, length, mass, modality and local-dimension flag. Each measure
' is converted from the model unit to the unit chosen in Options.Current and rounded to that
' unit's configured digit count. All values are captured as strings before the Rebar is disposed,
' so the message is built only from those strings.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Public Class RebarPropertiesOverrule
  Inherits PropertiesOverrule

  Public Overrides Sub [List](entity As Autodesk.AutoCAD.DatabaseServices.Entity)
    Dim db As Database = HostApplicationServices.WorkingDatabase

    Dim pl As Polyline = entity
    Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument
    ' GetRebar must return a Rebar here, because every following line reads from it before the
    ' message is built.
    Dim currentRebar As Rebar = Rebar.GetRebar(doc.Database, pl)
    Dim valDiameterUd, valCrossSection, valLengthMu As String
    Dim strDiameterUd, strCrossSectionUnit, strMassUnit, strLengthMu As String
    Dim strMass As String
    Dim strModality As String
    Dim strInclude As String

    ' Math.Round takes the digit count from the options and by default rounds halves to even. With
    ' 2 digits, 12.3456 becomes 12.35 and 2.125 becomes 2.12.
    Dim dtemp As Double = Math.Round(Units.Convert(currentRebar.Diameter_ud, Options.Current.Units.ModelUnit, Options.Current.Units.RebarDiameterUnit), CInt(Options.Current.Digits.RebarDiameterDigits))
    valDiameterUd = dtemp.ToString
    strDiameterUd = Units.ShortName(Options.Current.Units.RebarDiameterUnit)
    ' The cross section is requested in the diameter unit and rounded with the diameter digit
    ' count. Its label appends 2 to that unit's short name to mark a squared unit, so mm becomes
    ' mm2.
    dtemp = Math.Round(currentRebar.CrossSection(Options.Current.Units.ModelUnit, Options.Current.Units.RebarDiameterUnit), CInt(Options.Current.Digits.RebarDiameterDigits))
    valCrossSection = dtemp.ToString
    strCrossSectionUnit = Units.ShortName(Options.Current.Units.RebarDiameterUnit) & "2"
    dtemp = Math.Round(Units.Convert(currentRebar.Length_ud, Options.Current.Units.ModelUnit, Options.Current.Units.RebarTotalLengthUnit), CInt(Options.Current.Digits.RebarTotalLengthDigits))
    valLengthMu = dtemp.ToString
    strLengthMu = Units.ShortName(Options.Current.Units.RebarTotalLengthUnit)
    ' The rounded Double is converted to String implicitly, so the decimal separator follows the
    ' current culture.
    strMass = Math.Round(currentRebar.Mass(Options.Current.Units.ModelUnit, Options.Current.Units.UnitOfMass), CInt(Options.Current.Digits.SingleRebarMassDigits))
    strMassUnit = Units.ShortName(Options.Current.Units.UnitOfMass)
    strModality = currentRebar.CurrentModality.ToString()
    strInclude = currentRebar.IncludeLocalDimensions.ToString()
    currentRebar.Dispose()

    Dim strMessage As String = "               REBAR:" & vbLf & "                   Handle: " & pl.Handle.ToString() & vbLf & "                   Diameter: " & valDiameterUd & " " & strDiameterUd & vbLf & "                   Cross section: " & valCrossSection &
                               " " & strCrossSectionUnit & vbLf & "                   Length: " & valLengthMu & " " & strLengthMu & vbLf & "                   Mass: " & strMass & " " & strMassUnit & vbLf & "                   Modality: " & strModality & vbLf &
                               "                   Include local dimensions: " & strInclude
    doc.Editor.WriteMessage(strMessage)

  End Sub


  Public Overrides Function GetClassID(entity As Autodesk.AutoCAD.DatabaseServices.DBObject) As Guid

  End Function
End Class
