Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' rappresenta una sedia per armatura (appoggio) bidimensionale
''' aperta verso destra
''' </summary>
''' <remarks></remarks>
Public Class Chair
    Private mRebar As Rebar
    Private mIsValid As Boolean
    Public ReadOnly Property Rebar As Rebar
        Get
            Return mRebar
        End Get
    End Property
    Public ReadOnly Property IsValid As Boolean
        Get
            Return mIsValid
        End Get
    End Property

    Public Enum WhichDimension
        FeetLength = 1
        BodyHeigth = 2
        BodyWidth = 3
    End Enum
    ''' <summary>
    ''' il punto di inserimento è l'angolo in basso a destra dell'ingombro
    ''' </summary>
    ''' <param name="database"></param>
    ''' <param name="diameter_ud"></param>
    ''' <param name="feetLength_ud"></param>
    ''' <param name="bodyHeigth_ud"></param>
    ''' <param name="bodyWidth_ud"></param>
    ''' <param name="xDirection"></param>
    ''' <param name="isOverruling"></param>
    ''' <param name="modality"></param>
    ''' <remarks></remarks>
    Public Sub New(database As Database, diameter_ud As Double, _
                   feetLength_ud As Double, bodyHeigth_ud As Double, bodyWidth_ud As Double, insertionPoint As Point3d, xDirection As Vector3d, isOverruling As Boolean, modality As Rebar.Modality, scale As Double, hideData As HideData, includeLocalDimensions As Boolean)

        '         normale del sistema locale orientato come la base della prima barra
        xDirection = xDirection.GetNormal
        Dim yDirection As Vector3d = xDirection.GetPerpendicularVector

        '         dati generali
        Dim BendingRadius_ud As Double
        Dim rayPlusThickness_ud As Double
        Dim Rebar_RayPlusThickness_ud As Double
        BendingRadius_ud = Options.Current.Rebar.BendingRadius_ud(diameter_ud)
        ' With BendingRadius_ud 40 and diameter 10 with thickness included, rayPlusThickness_ud is
        ' 20 and thickness_ud is 10.
        rayPlusThickness_ud = 0.5 * BendingRadius_ud
        Rebar_RayPlusThickness_ud = BendingRadius_ud    'perchè senno si spaccia
        Dim thickness_ud As Double
        If Options.Current.LocalDimension.IncludeThickness Then
            thickness_ud = diameter_ud
        Else
            thickness_ud = 0
        End If

        '         dati per la prima curva
        '         riga 1: feet
        Dim lengthRiga1_ud As Double
        ' Same example, feet 100: 100 - 20 - 5 = 75.
        lengthRiga1_ud = feetLength_ud - rayPlusThickness_ud - 0.5 * thickness_ud
        Dim point1 As Point3d       '      = P0
        Dim point2 As Point3d       '      = P0 + (length - rayon + thickness) * xVersor
        point1 = insertionPoint
        ' (xDirection - yDirection) / √2 is a unit vector at 45°, so the foot's drawn length is
        ' exactly lengthRiga1_ud.
        point2 = insertionPoint + (lengthRiga1_ud / Math.Sqrt(2)) * (xDirection - yDirection)

        '         dati per la seconda curva
        '         riga 2: verticale di appoggio
        Dim lengthRiga2_ud As Double
        lengthRiga2_ud = bodyHeigth_ud - rayPlusThickness_ud - thickness_ud

        '         riga 3: orizzontale da ancorare
        Dim lengthRiga3_ud As Double
        lengthRiga3_ud = bodyWidth_ud - thickness_ud

        '         riga 4: verticale appoggiante
        Dim VerticaleApp As Double
        ' Tangent length of the final 45° bend: (radius + half thickness) × tan(π/8); with the
        ' example values (40 + 5) × 0.4142 ≈ 18.6.
        VerticaleApp = (Rebar_RayPlusThickness_ud + 0.5 * thickness_ud) * Math.Tan(Math.PI / 8)
        Dim lengthRiga4_ud As Double
        lengthRiga4_ud = bodyHeigth_ud - 0.5 * thickness_ud - VerticaleApp
        Dim lengthRiga5_ud As Double
        lengthRiga5_ud = feetLength_ud - VerticaleApp

        '         verifiche
        If lengthRiga1_ud <= 0 Then Me.mIsValid = False : Exit Sub
        ' Any failed check leaves the chair invalid with mRebar Nothing, which DrawMe, EraseMe and
        ' Dispose check before use.
        If lengthRiga2_ud - BendingRadius_ud <= 0 Then Me.mIsValid = False : Exit Sub
        If lengthRiga4_ud - BendingRadius_ud <= 0 Then Me.mIsValid = False : Exit Sub
        If lengthRiga5_ud <= 0 Then Me.mIsValid = False : Exit Sub
        mIsValid = True

        '         disegno della sedia
        mRebar = New Rebar(database, New NodeInput(point1), New NodeInput(point2), xDirection, diameter_ud, isOverruling, modality, scale, hideData)


        mRebar.IncludeLocalDimensions = includeLocalDimensions
        Dim ang As Double = 2.35619449019234513    '      3/4*Pi
        ' Each BuildMe appends from the current end of the centerline, so the call order is the
        ' bar shape: foot, 135° bend, up, across, down, 45° bend, foot.
        mRebar.BuildMe(New AngleRadiusCurvedSectionInput(ang, rayPlusThickness_ud))
        Dim PuntoVert As Point3d = mRebar.CenterLine.VerticeFinal
        Dim PuntoA As Point3d 'vertice finale riga 2
        PuntoA = PuntoVert + lengthRiga2_ud * yDirection        '         riga 2
        mRebar.BuildMe(New NodeInput(PuntoA))
        Dim PuntoB As Point3d 'vertice finale riga 3
        PuntoB = PuntoA + lengthRiga3_ud * xDirection        '         riga 3
        mRebar.BuildMe(New NodeInput(PuntoB))
        Dim PuntoC As Point3d 'vertice finale riga 4
        PuntoC = PuntoB - lengthRiga4_ud * yDirection        '         riga 4
        mRebar.BuildMe(New NodeInput(PuntoC))
        mRebar.BuildMe(New AngleRadiusCurvedSectionInput(Math.PI / 4, Rebar_RayPlusThickness_ud))        '         ottavo di circonferenza
        PuntoVert = mRebar.CenterLine.VerticeFinal
        Dim PuntoA_prime As Point3d
        ' The last foot runs in the same diagonal direction as the first.
        PuntoA_prime = PuntoVert + (lengthRiga5_ud / Math.Sqrt(2)) * (xDirection - yDirection)
        mRebar.BuildMe(New NodeInput(PuntoA_prime))

    End Sub
    Public Sub DrawMe()
        If mRebar Is Nothing Then Exit Sub
        If IsValid Then
            mRebar.DrawMe()
        End If
    End Sub

    Public Sub EraseMe()
        If mRebar Is Nothing Then Exit Sub
        If IsValid Then
            mRebar.EraseMe()
        End If
    End Sub
    Public Sub Dispose()
        If mRebar Is Nothing Then Exit Sub
        If IsValid Then
            mRebar.Dispose()
        End If
    End Sub
End Class
