''' <summary>
''' Holds three independent flags named for 45, 90 and 135. The parameterless constructor turns
''' Hide45 off and the other two on, while the second constructor takes all three values explicitly.
''' </summary>
Public Class HideData

    Public Property Hide45() As Boolean
        Get
            Return _Hide45
        End Get
        Set(ByVal value As Boolean)
            _Hide45 = value
        End Set
    End Property
    Private _Hide45 As Boolean
    Public Property Hide90() As Boolean
        Get
            Return _Hide90
        End Get
        Set(ByVal value As Boolean)
            _Hide90 = value
        End Set
    End Property
    Private _Hide90 As Boolean
    Public Property Hide135() As Boolean
        Get
            Return _Hide135
        End Get
        Set(ByVal value As Boolean)
            _Hide135 = value
        End Set
    End Property
    Private _Hide135 As Boolean

    ''' <summary>
    ''' Only Hide45 starts False here; Hide90 and Hide135 start True, unlike the plain Boolean
    ''' default.
    ''' </summary>
    Friend Sub New()
        Me.Hide45 = False
        Me.Hide90 = True
        Me.Hide135 = True
    End Sub

    Friend Sub New(ByVal hide45 As Boolean, ByVal hide90 As Boolean, ByVal hide135 As Boolean)
        Me.Hide45 = hide45
        Me.Hide90 = hide90
        Me.Hide135 = hide135
    End Sub

End Class
