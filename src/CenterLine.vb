Imports Autodesk.AutoCAD.Geometry

''' <summary>
''' Ordered list of Section objects forming the bar axis; each appended section starts at the end
''' point of the current last one.
''' </summary>
Public Class CenterLine
    Inherits CollectionBase

#Region " collection "
    ''' <summary>
    ''' Leaves the list empty; VerticeInitial, VerticeFinal, TrattoInitial, TrattoFinal and every
    ''' AppendiTratto overload read Me(0) or Me(Count - 1), so they need at least one section.
    ''' </summary>
    Friend Sub New()
    End Sub
    Public Sub New(datiPrimoTrattoDritto As InitialStraightSectionData)
        Dim MyStraightSection As StraightSection
        MyStraightSection = New StraightSection(datiPrimoTrattoDritto.Point1, datiPrimoTrattoDritto.Point2)
        List.Add(MyStraightSection)
    End Sub

    Public Sub New(datiPrimoTrattoCurvo As InitialCurvedSectionData)
        Dim MyCurvedSection As CurvedSection
        MyCurvedSection = New CurvedSection(datiPrimoTrattoCurvo.Point1, datiPrimoTrattoCurvo.Point2, datiPrimoTrattoCurvo.Point3)
        List.Add(MyCurvedSection)
    End Sub

    Public Sub New(tratto As Section)
        List.Add(tratto)
    End Sub
    ''' <summary>
    ''' appende un tratto rettilineo continuo
    ''' </summary>
    ''' <param name="datiTrattoDrittoContinuo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AppendiTratto(datiTrattoDrittoContinuo As AppendedContinuousStraightSectionData) As Boolean
        Dim Lunghezza As Double = datiTrattoDrittoContinuo.Length
        ' A zero or negative length is rejected without changing the list.
        If Lunghezza <= 0 Then Return False
        Dim VersoreChiudente As Vector3d    '             il punto iniziale e finale e creo il tratto
        Dim TangenteChiudente As Vector3d
        Dim PuntoIniz As Point3d
        Dim PuntoFin As Point3d
        With TrattoFinal
            PuntoIniz = .PointFinal
            TangenteChiudente = .TangenteFinal
        End With
        VersoreChiudente = TangenteChiudente.GetNormal
        ' The new end lies along the normalized final tangent: end (10,0,0), tangent (2,0,0) and
        ' length 5 give (15,0,0).
        PuntoFin = PuntoIniz + Lunghezza * VersoreChiudente
        List.Add(New StraightSection(PuntoIniz, PuntoFin))  '             creo il tratto
        Return True
    End Function
    ''' <summary>
    ''' appende un tratto curvo continuo
    ''' </summary>
    ''' <param name="datiTrattoCurvoContinuo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AppendiTratto(datiTrattoCurvoContinuo As AngleRadiusAppendedContinuousCurvedSectionData) As Boolean
        Dim Raggio As Double = datiTrattoCurvoContinuo.Radius
        Dim angolo As Double = datiTrattoCurvoContinuo.SignedAngle
        ' Rejected: non-positive radius, zero angle, or more than a full turn. The sign of the
        ' angle is passed on to CurvedSection unchanged.
        If Raggio <= 0 Or angolo = 0 Or Math.Abs(angolo) > 2 * Math.PI Then Return False
        Dim PuntoIniz As Point3d                                '             il punto iniziale
        Dim TangenteInizCurva As Vector3d                       '             la tangente iniziale
        With TrattoFinal
            PuntoIniz = .PointFinal
            TangenteInizCurva = .TangenteFinal
        End With
        List.Add(New CurvedSection(PuntoIniz, TangenteInizCurva, Raggio, angolo))  '             creo il tratto
        Return True
    End Function

    Public Function AppendiTratto(datiTrattoCurvoContinuo As OnePointAppendedContinuousCurvedSectionData) As Boolean
        Dim PuntoIniz As Point3d                                '         il punto iniziale
        Dim PuntoPassaggio As Point3d                           '         il punto passaggio
        Dim TangenteInizCurva As Vector3d                               '             la tangente iniziale
        Dim TrattoInizCurva As Section = TrattoFinal
        With TrattoInizCurva
            PuntoIniz = .PointFinal
            TangenteInizCurva = .TangenteFinal
        End With
        PuntoPassaggio = datiTrattoCurvoContinuo.point
        ' A pass point in line with the last section is rejected and nothing is appended.
        If IsInLineaColTratto(TrattoInizCurva, PuntoPassaggio) Then Return False
        List.Add(New CurvedSection(PuntoIniz, TangenteInizCurva, PuntoPassaggio))
        Return True
    End Function
    ''' <summary>
    ''' appende un tratto rettilineo discontinuo
    ''' </summary>
    ''' <param name="datiTrattoDrittoDiscontinuo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AppendiTratto(datiTrattoDrittoDiscontinuo As AppendedDiscontinuousStraightSectionData) As Boolean
        Dim PuntoIniz As Point3d                            'il punto iniziale e quello finale
        Dim PuntoFin As Point3d
        PuntoIniz = TrattoFinal.PointFinal
        PuntoFin = datiTrattoDrittoDiscontinuo.Point
        ' A point equal to the current end within the default tolerance of IsEqualTo is rejected;
        ' 0 converts to False.
        If PuntoFin.IsEqualTo(PuntoIniz) Then Return 0                  'se coincidono non appende
        List.Add(New StraightSection(PuntoIniz, PuntoFin))
        Return True
    End Function
    ''' <summary>
    ''' appende un tratto curvo discontinuo
    ''' </summary>
    ''' <param name="datiTrattoCurvoDiscontinuo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AppendiTratto(datiTrattoCurvoDiscontinuo As AppendedDiscontinuousCurvedSectionData) As Boolean
        Dim PuntoIniz As Point3d                                '         il punto iniziale
        Dim PuntoInt As Point3d                                 '         il punto intermedio
        Dim PuntoFin As Point3d                                 '         il punto finale per costruire il tratto curvo
        PuntoIniz = TrattoFinal.PointFinal
        PuntoInt = datiTrattoCurvoDiscontinuo.Point1
        PuntoFin = datiTrattoCurvoDiscontinuo.Point2
        If Sono3PuntiAllineati(PuntoIniz, PuntoInt, PuntoFin) Then Return False 'se i punti sono allineati non appende
        List.Add(New CurvedSection(PuntoIniz, PuntoInt, PuntoFin)) '         creo il tratto
        Return True
    End Function
#End Region

#Region " proprietà (ReadOnly) "

    Default Public ReadOnly Property Item(index As Integer) As Section
        Get
            Return CType(List(index), Section)
        End Get
    End Property
    ''' <summary>
    ''' aggiunge il tratto passato e restituisce l'indice di aggiunta (start 0)
    ''' non disponibile all'utente
    ''' </summary>
    ''' <param name="tratto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Friend Function Add(tratto As Section) As Integer
        ' Returns the zero-based index given by List.Add.
        Return List.Add(tratto)
    End Function
    Public Sub Remove(trattoDaRimuovere As Section)
        List.Remove(trattoDaRimuovere)
    End Sub
    Public Sub RemoveAt(index As Integer)
        ' Removes by value: List.Remove drops the first matching entry, so if the same Section
        ' object occurs twice the earlier one goes, not necessarily the one at index.
        Remove(Me(index))
    End Sub
    Public Sub RemoveLast()
        Remove(TrattoFinal)
    End Sub
    Public ReadOnly Property VerticeInitial As Point3d
        Get
            Return Me(0).PointInitial
        End Get
    End Property
    Public ReadOnly Property VerticeFinal As Point3d
        Get
            Return Me(Count - 1).PointFinal
        End Get
    End Property
    Public ReadOnly Property TrattoInitial As Section
        Get
            Return Me(0)
        End Get
    End Property
    Public ReadOnly Property TrattoFinal As Section
        Get
            Return Me(Count - 1)
        End Get
    End Property
#End Region

End Class
