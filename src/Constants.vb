Public Class Constants

    Public Const AppName As String = "AutoRebar"

    ''' <summary>
    ''' 7850 [kg/m³]
    ''' </summary>
    Public Const SteelWeight_kgm3 As Double = 7850

    ''' <summary>
    ''' Options2
    ''' </summary>
    Public Const OptionsFileName As String = "Options2"

    ''' <summary>
    ''' Bends at 1.1 times the standard bending radius or wider get the radius, angle and length
    ''' label.
    ''' </summary>
    Public Const toleranceRAL As Double = 1.1

    ''' <summary>
    ''' 1°
    ''' </summary>
    Public Const tolerance_rad As Double = 1 * Math.PI / 180
    Public Const fontWidthFactor As Double = 0.75

    Public Const MiniatureLocalDimensionTextHeight_mm As Double = 1.5

    Public Const BBS_BTR_Name As String = "AutoRebar_BBS"

    ''' <summary>
    ''' 0.001 * π rad is about 0.18 degrees, much tighter than tolerance_rad, which is 1 degree.
    ''' </summary>
    Public Const AngleTolerance As Double = 0.001 * Math.PI

End Class
