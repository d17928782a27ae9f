' Counts the items in a grouping as n times (a + b), then multiplies that by the number of spacing
' steps that fit along an extension. The extension is either fixed when the object is built or,
' for an instance built with a dimension handle and a database, re-read from that dimension's
' Measurement each time GetTotalNumber is evaluated. Reading GetTotalNumber therefore also updates
' Extension_ud and ConnectionLost, so read those only after it.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class GroupingData

    ''' <summary>
    ''' The defaults n = 0, a = 1 and b = 0 make a parameterless instance count zero until n is set.
    ''' </summary>
    Public n As Integer = 0
    Public a As Integer = 1
    Public b As Integer = 0

    Public Spacing_ud As Double = 0

    Private mExtension_ud As Double = 0
    Public ReadOnly Property Extension_ud() As Double
        Get
            Return mExtension_ud
        End Get
    End Property

    Private mDatabase As Database
    Public ReadOnly Property database() As Database
        Get
            Return mDatabase
        End Get
    End Property

    Private mIsConnectedToDimension As Boolean = False
    Public ReadOnly Property IsConnectedToDimension() As Boolean
        Get
            Return mIsConnectedToDimension
        End Get
    End Property

    Private mDimensionHandle As Handle
    Public ReadOnly Property DimensionHandle() As Handle
        Get
            Return mDimensionHandle
        End Get
    End Property

    Private mConnectionLost As Boolean
    Public ReadOnly Property ConnectionLost() As Boolean
        Get
            Return mConnectionLost
        End Get
    End Property

    Public ReadOnly Property GetTotalNumber() As Integer
        Get
            ' A spacing of zero or less returns before the dimension lookup, so ConnectionLost and
            ' Extension_ud keep their previous values.
            If Spacing_ud <= 0 Then Return n * (a + b)

            If IsConnectedToDimension Then
                Dim [dim] As Dimension = Utility.TryGetDimension(database, DimensionHandle)

                ' If the dimension can no longer be found, ConnectionLost is set and the count
                ' becomes 0; the code does not fall back to the last extension.
                If [dim] Is Nothing Then
                    mConnectionLost = True
                    Return 0
                End If

                mExtension_ud = [dim].Measurement
                mConnectionLost = False
            End If

            If Extension_ud <= 0 Then Return n * (a + b)

            ' Int floors the quotient. For example, extension 1000, spacing 300, n 2, a 1 and b 1
            ' give d = 3 and a count of 2 * 2 * 4 = 16.
            Dim d As Integer = Int(Extension_ud / Spacing_ud)

            Return n * (a + b) * (d + 1)
        End Get
    End Property

    ''' <summary>
    ''' Every field keeps its default: the database and handle stay unset and IsConnectedToDimension
    ''' is False.
    ''' </summary>
    Friend Sub New()

    End Sub

    'senza dimensione
    Friend Sub New(ByVal n As Integer, ByVal a As Integer, ByVal b As Integer, ByVal spacing_ud As Double, ByVal extension_ud As Double)
        Me.n = n
        Me.a = a
        Me.b = b
        Me.Spacing_ud = spacing_ud
        Me.mExtension_ud = extension_ud
    End Sub


    'con dimensione
    Friend Sub New(ByVal n As Integer, ByVal a As Integer, ByVal b As Integer, ByVal spacing_ud As Double, ByVal dimensionHandle As Handle, ByVal db As Database)
        Me.n = n
        Me.a = a
        Me.b = b
        Me.Spacing_ud = spacing_ud
        Me.mDimensionHandle = dimensionHandle
        Me.mIsConnectedToDimension = True

        Me.mDatabase = db

    End Sub

End Class
