''' <summary>
''' Remembers, for as long as the application runs, the last values used for bar, stirrup, crosstie,
''' hook and chair diameters, the chair's sizes, the spacing and the bar count, all as Shared
''' properties. Each property clamps on both read and write: a backing field that is unset or not
''' positive reads as a fixed default, and assigning a value that is not positive stores that
''' default instead. ConcreteCover_mm differs on write, clamping negatives to 0 rather than to its
''' default. Because the fields start at 0, every getter returns its default until a positive value
''' is assigned.
''' </summary>
Public Class Last
#Region " Proprietà degli ultimi utilizzati "

    'finestra piegatura/barre dritte/barre ad U
    Private Shared mRebarDiameter_mm As Double
    ''' <summary>
    ''' Reads 20 while unset. Setting 0 or less stores 20, so after any assignment the field holds a
    ''' positive value.
    ''' </summary>
    Public Shared Property RebarDiameter_mm() As Double
        Get
            If mRebarDiameter_mm <= 0 Then
                Return 20
            Else
                Return mRebarDiameter_mm
            End If
        End Get
        Set(ByVal Value As Double)
            If Value <= 0 Then
                mRebarDiameter_mm = 20
            Else
                mRebarDiameter_mm = Value
            End If
        End Set
    End Property

    Private Shared mStirrupDiameter_mm As Double
    ''' <summary>
    ''' Uses the same clamping as RebarDiameter_mm, with a default of 10.
    ''' </summary>
    Public Shared Property StirrupDiameter_mm() As Double
        Get
            If mStirrupDiameter_mm <= 0 Then
                Return 10
            Else
                Return mStirrupDiameter_mm
            End If
        End Get
        Set(ByVal Value As Double)
            If Value <= 0 Then
                mStirrupDiameter_mm = 10
            Else
                mStirrupDiameter_mm = Value
            End If
        End Set
    End Property

    Private Shared mConcreteCover_mm As Double
    ''' <summary>
    ''' The setter accepts 0 and turns negatives into 0, but the getter maps 0 back to 30. For
    ''' example, setting 0 and then reading returns 30, so a zero cover cannot be read back.
    ''' </summary>
    Public Shared Property ConcreteCover_mm() As Double
        Get
            If mConcreteCover_mm <= 0 Then
                Return 30
            Else
                Return mConcreteCover_mm
            End If
        End Get
        Set(ByVal Value As Double)
            If Value < 0 Then
                mConcreteCover_mm = 0
            Else
                mConcreteCover_mm = Value
            End If
        End Set
    End Property

    'finestra parallelepipedo
    Private Shared mCrosstieDiameter_mm As Double
    ''' <summary>
    ''' Default 10, with a non-positive assignment stored as 10.
    ''' </summary>
    Public Shared Property CrosstieDiameter_mm() As Double
        Get
            If mCrosstieDiameter_mm <= 0 Then
                Return 10
            Else
                Return mCrosstieDiameter_mm
            End If
        End Get
        Set(ByVal Value As Double)
            If Value <= 0 Then
                mCrosstieDiameter_mm = 10
            Else
                mCrosstieDiameter_mm = Value
            End If
        End Set
    End Property

    'finestra uncino
    Private Shared mHookedDiameter1_mm As Double
    ''' <summary>
    ''' Default 20, with a non-positive assignment stored as 20.
    ''' </summary>
    Public Shared Property HookedDiameter1_mm() As Double
        Get
            If mHookedDiameter1_mm <= 0 Then
                Return 20
            Else
                Return mHookedDiameter1_mm
            End If
        End Get
        Set(ByVal Value As Double)
            If Value <= 0 Then
                mHookedDiameter1_mm = 20
            Else
                mHookedDiameter1_mm = Value
            End If
        End Set
    End Property

    Private Shared mHookedDiameter2_mm As Double
    ''' <summary>
    ''' Kept separate from HookedDiameter1_mm with the same default of 20, so the two hook diameters
    ''' can hold different values.
    ''' </summary>
    Public Shared Property HookedDiameter2_mm() As Double
        Get
            If mHookedDiameter2_mm <= 0 Then
                Return 20
            Else
                Return mHookedDiameter2_mm
            End If
        End Get
        Set(ByVal Value As Double)
            If Value <= 0 Then
                mHookedDiameter2_mm = 20
            Else
                mHookedDiameter2_mm = Value
            End If
        End Set
    End Property

    'finestra sedia
    Private Shared mChairDiameter_mm As Double
    ''' <summary>
    ''' Default 20, with a non-positive assignment stored as 20.
    ''' </summary>
    Public Shared Property ChairDiameter_mm() As Double
        Get
            If mChairDiameter_mm <= 0 Then
                Return 20
            Else
                Return mChairDiameter_mm
            End If
        End Get
        Set(ByVal Value As Double)
            If Value <= 0 Then
                mChairDiameter_mm = 20
            Else
                mChairDiameter_mm = Value
            End If
        End Set
    End Property

    Private Shared mChairFeetLength_mm As Double
    ''' <summary>
    ''' Default 400, with a non-positive assignment stored as 400.
    ''' </summary>
    Public Shared Property ChairFeetLength_mm() As Double
        Get
            If mChairFeetLength_mm <= 0 Then
                Return 400
            Else
                Return mChairFeetLength_mm
            End If
        End Get
        Set(ByVal Value As Double)
            If Value <= 0 Then
                mChairFeetLength_mm = 400
            Else
                mChairFeetLength_mm = Value
            End If
        End Set
    End Property

    Private Shared mChairBodyHeigth_mm As Double
    ''' <summary>
    ''' Default 1000, with a non-positive assignment stored as 1000.
    ''' </summary>
    Public Shared Property ChairBodyHeigth_mm() As Double
        Get
            If mChairBodyHeigth_mm <= 0 Then
                Return 1000
            Else
                Return mChairBodyHeigth_mm
            End If
        End Get
        Set(ByVal Value As Double)
            If Value <= 0 Then
                mChairBodyHeigth_mm = 1000
            Else
                mChairBodyHeigth_mm = Value
            End If
        End Set
    End Property

    Private Shared mChairBodyWidth_mm As Double
    ''' <summary>
    ''' Default 500, with a non-positive assignment stored as 500.
    ''' </summary>
    Public Shared Property ChairBodyWidth_mm() As Double
        Get
            If mChairBodyWidth_mm <= 0 Then
                Return 500
            Else
                Return mChairBodyWidth_mm
            End If
        End Get
        Set(ByVal Value As Double)
            If Value <= 0 Then
                mChairBodyWidth_mm = 500
            Else
                mChairBodyWidth_mm = Value
            End If
        End Set
    End Property

    'finestra raggruppamenti e finestra inserisci barre con measure
    Private Shared mSpacing_mm As Double
    ''' <summary>
    ''' Default 200. One Shared value serves both windows, so setting it from one changes what the
    ''' other reads.
    ''' </summary>
    Public Shared Property Spacing_mm() As Double
        Get
            If mSpacing_mm <= 0 Then
                Return 200
            Else
                Return mSpacing_mm
            End If
        End Get
        Set(ByVal Value As Double)
            If Value <= 0 Then
                mSpacing_mm = 200
            Else
                mSpacing_mm = Value
            End If
        End Set
    End Property

    'finestra raggruppamenti
    Private Shared m_NumberOfBars As Integer
    ''' <summary>
    ''' An Integer count with a default of 5. Any assignment of 0 or less resets it to 5, so a count
    ''' of 0 can never be stored.
    ''' </summary>
    Public Shared Property NumberOfBars() As Integer
        Get
            If m_NumberOfBars <= 0 Then
                Return 5
            Else
                Return m_NumberOfBars
            End If
        End Get
        Set(ByVal Value As Integer)
            If Value <= 0 Then
                m_NumberOfBars = 5
            Else
                m_NumberOfBars = Value
            End If
        End Set
    End Property


#End Region

End Class
