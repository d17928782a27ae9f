' Holds the program's drawing and rebar settings as process-wide shared state, grouped under
' Options.Current, with constant fallback values under Options.Defaults. The private shared fields
' live in Current, and its nested classes read and write them directly. Every getter of a stored
' setting first calls CheckStatus, which runs Files.ReadOptionsFromFile once, so the first read of
' any setting triggers the load. Setters only assign the field and never trigger the load. The
' bending-schedule sizes, the section-bar factors and ScaleForBendingSchedule come straight from
' Defaults without a load, but their _ud helpers read the units and so still load.
Imports Autodesk.AutoCAD.DatabaseServices

Public Class Options
  ''' <summary>
  ''' Starts False and is set True only by CheckStatus. Nothing in this class resets it, so the file
  ''' read runs at most once unless that read throws.
  ''' </summary>
  Private Shared AreInitialized As Boolean = False

  ''' <summary>
  ''' Lazy loader shared by every stored-setting getter in Current and its nested classes. Those
  ''' getters call it before returning their field, so a value is never handed out before the read
  ''' has been attempted.
  ''' </summary>
  Private Shared Sub CheckStatus()
    If Not AreInitialized Then
      ' The flag is set only after the read returns, so if the read throws, AreInitialized stays
      ' False and the next getter tries the read again.
      Files.ReadOptionsFromFile()
      AreInitialized = True
    End If
  End Sub

  ''' <summary>
  ''' Nested classes here are only grouping namespaces over the shared fields declared below. They
  ''' have no instances or instance state.
  ''' </summary>
  Public Class Current
    'Units
    Private Shared mLayoutUnit As UnitsValue
    Private Shared mModelUnit As UnitsValue
    Private Shared mLocalDimensionUnit As UnitsValue
    Private Shared mRebarDiameterUnit As UnitsValue
    Private Shared mRebarTotalLengthUnit As UnitsValue
    Private Shared mSpacingUnit As UnitsValue
    Private Shared mExtensionUnit As UnitsValue
    Private Shared mUnitOfMass As UnitsOfMass

    '''<summary>
    ''' number of digits in which the variables are displayed
    ''' '''</summary>
    Private Shared mLocalDimensionDigits As Byte
    Private Shared mRebarDiameterDigits As Byte
    Private Shared mRebarTotalLengthDigits As Byte
    Private Shared mSpacingDigits As Byte
    Private Shared mExtensionDigits As Byte
    'Total mass of a single bar
    Private Shared mSingleRebarMassDigits As Byte

    ''' <summary>
    ''' Paper-to-model multiplier that the parameterless TextHeight_ud overloads of LocalDimension
    ''' and Mark apply before the unit conversion.
    ''' </summary>
    Private Shared mScale As Double

    Private Shared mTypeFace As String
    Private Shared mBold As Boolean
    Private Shared mItalic As Boolean

    Private Shared mIncludeLocalDimension As Boolean
    Private Shared mIsOverruling As Boolean
    Private Shared mModality As zalranex.AutoRebar.Rebar.Modality
    Private Shared mStirrupHookPosition As Stirrup.HookMark

    ''' <summary>
    ''' Height in paper space, in the layout unit. LocalDimension.TextHeight_ud scales and converts
    ''' it to model units.
    ''' </summary>
    Private Shared mTextHeight_pa As Double
    Private Shared mUnitarOffset As Double
    Private Shared mHide45 As Boolean
    Private Shared mHide90 As Boolean
    Private Shared mHide135 As Boolean
    Private Shared mIncludeThickness As Boolean

    Private Shared mHookLength_fi As Integer
    Private Shared mHookMark As Stirrup.HookMark

    'Crosstie hook angles
    Private Shared mCrosstieHookAngle1 As Crosstie.HookAngle
    Private Shared mCrosstieHookAngle2 As Crosstie.HookAngle

    Private Shared mMarkTextHeight_pa As Double
    Private Shared mStartingMark As Integer
    Private Shared mDisplayN As Boolean
    Private Shared mDisplayL As Boolean
    Private Shared mDisplayE As Boolean

    Private Shared mCallDisplayD As Boolean
    Private Shared mCallDisplayN As Boolean 'number of bars
    Private Shared mCallDisplayL As Boolean 'length of bar when composed
    Private Shared mCallDisplayE As Boolean 'extension
    Private Shared mCallDisplayNotes As Boolean 'notes

    ''' <summary>
    ''' Backs SecBars.CrossHairs. It is loaded like the other stored settings, while the other
    ''' SecBars values are fixed constants.
    ''' </summary>
    Private Shared mCrossHair As CrossHairsEnum

    ''' <summary>
    ''' The getter loads the options first. The setter writes mScale directly without loading or
    ''' validating, so zero or negative scales pass through to every TextHeight_ud that uses this
    ''' value.
    ''' </summary>
    Public Shared Property Scale() As Double
      Get
        CheckStatus()
        Return mScale
      End Get
      Set(ByVal Value As Double)
        mScale = Value
      End Set
    End Property

    ''' <summary>
    ''' Reads the shared field Defaults.ScaleForBendingSchedule on every call and does not call
    ''' CheckStatus. Reassigning that default field at run time therefore changes this value
    ''' immediately.
    ''' </summary>
    Public Shared ReadOnly Property ScaleForBendingSchedule() As Double
      Get
        Return Defaults.ScaleForBendingSchedule
      End Get
    End Property

    ''' <summary>
    ''' Units used by the conversions in this class. Every getter loads the options before
    ''' returning.
    ''' </summary>
    Public Class Units
      Public Shared Property LayoutUnit() As UnitsValue
        Get
          CheckStatus()
          Return mLayoutUnit
        End Get
        Set(ByVal Value As UnitsValue)
          mLayoutUnit = Value
        End Set
      End Property
      ''' <summary>
      ''' Read by BendingRadius_ud, HookLength_ud, Factor and every _ud helper, so those functions
      ''' also trigger the load and give results in whatever unit this currently holds.
      ''' </summary>
      Public Shared Property ModelUnit() As UnitsValue
        Get
          CheckStatus()
          Return mModelUnit
        End Get
        Set(ByVal Value As UnitsValue)
          mModelUnit = Value
        End Set
      End Property
      Public Shared Property LocalDimensionUnit() As UnitsValue
        Get
          CheckStatus()
          Return mLocalDimensionUnit
        End Get
        Set(ByVal Value As UnitsValue)
          mLocalDimensionUnit = Value
        End Set
      End Property
      Public Shared Property RebarDiameterUnit() As UnitsValue
        Get
          CheckStatus()
          Return mRebarDiameterUnit
        End Get
        Set(ByVal Value As UnitsValue)
          mRebarDiameterUnit = Value
        End Set
      End Property
      Public Shared Property RebarTotalLengthUnit() As UnitsValue
        Get
          CheckStatus()
          Return mRebarTotalLengthUnit
        End Get
        Set(ByVal Value As UnitsValue)
          mRebarTotalLengthUnit = Value
        End Set
      End Property

      Public Shared Property SpacingUnit() As UnitsValue
        Get
          CheckStatus()
          Return mSpacingUnit
        End Get
        Set(ByVal Value As UnitsValue)
          mSpacingUnit = Value
        End Set
      End Property
      Public Shared Property ExtensionUnit() As UnitsValue
        Get
          CheckStatus()
          Return mExtensionUnit
        End Get
        Set(ByVal Value As UnitsValue)
          mExtensionUnit = Value
        End Set
      End Property
      Public Shared Property UnitOfMass() As UnitsOfMass
        Get
          CheckStatus()
          Return mUnitOfMass
        End Get
        Set(ByVal Value As UnitsOfMass)
          mUnitOfMass = Value
        End Set
      End Property
    End Class 'Current.Units

    ''' <summary>
    ''' Numbers of decimal digits, held as Byte, so the range is 0 to 255. The defaults are 0,
    ''' except for extension and single-bar mass, which default to 2.
    ''' </summary>
    Public Class Digits

      Public Shared Property LocalDimensionDigits() As Byte
        Get
          CheckStatus()
          Return mLocalDimensionDigits
        End Get
        Set(ByVal Value As Byte)
          mLocalDimensionDigits = Value
        End Set
      End Property
      Public Shared Property RebarDiameterDigits() As Byte
        Get
          CheckStatus()
          Return mRebarDiameterDigits
        End Get
        Set(ByVal Value As Byte)
          mRebarDiameterDigits = Value
        End Set
      End Property
      Public Shared Property RebarTotalLengthDigits() As Byte
        Get
          CheckStatus()
          Return mRebarTotalLengthDigits
        End Get
        Set(ByVal Value As Byte)
          mRebarTotalLengthDigits = Value
        End Set
      End Property
      Public Shared Property SpacingDigits() As Byte
        Get
          CheckStatus()
          Return mSpacingDigits
        End Get
        Set(ByVal Value As Byte)
          mSpacingDigits = Value
        End Set
      End Property
      Public Shared Property ExtensionDigits() As Byte
        Get
          CheckStatus()
          Return mExtensionDigits
        End Get
        Set(ByVal Value As Byte)
          mExtensionDigits = Value
        End Set
      End Property

      Public Shared Property SingleRebarMassDigits() As Byte
        Get
          CheckStatus()
          Return mSingleRebarMassDigits
        End Get
        Set(ByVal Value As Byte)
          mSingleRebarMassDigits = Value
        End Set
      End Property
    End Class 'Current.Digits

    ''' <summary>
    ''' Text style settings. The typeface is stored as a plain string, and nothing here checks it
    ''' against installed fonts.
    ''' </summary>
    Public Class Font

      ''' <summary>
      ''' Typeface 
      ''' </summary>        
      Public Shared Property TypeFace() As String
        Get
          CheckStatus()
          Return mTypeFace
        End Get
        Set(ByVal Value As String)
          mTypeFace = Value
        End Set
      End Property
      Public Shared Property Bold() As Boolean
        Get
          CheckStatus()
          Return mBold
        End Get
        Set(ByVal Value As Boolean)
          mBold = Value
        End Set
      End Property

      Public Shared Property Italic() As Boolean
        Get
          CheckStatus()
          Return mItalic
        End Get
        Set(ByVal Value As Boolean)
          mItalic = Value
        End Set
      End Property
    End Class 'Current.Font

    ''' <summary>
    ''' Rebar drawing settings plus two geometry helpers. The helpers work in model units and read
    ''' ModelUnit, so calling them triggers the options load.
    ''' </summary>
    Public Class Rebar
      ''' <summary>
      ''' Determines if local dimensions must be drawn
      ''' '''</summary>
      ''' 
      Public Shared Property IncludeLocalDimensions() As Boolean
        Get
          CheckStatus()
          Return mIncludeLocalDimension
        End Get
        Set(ByVal Value As Boolean)
          mIncludeLocalDimension = Value
        End Set
      End Property

      ''' <summary>
      ''' Determines the drawing of a rebar based on the options.
      ''' Things not included are:
      ''' -display of the hooks: based on the hooks on the element and on option.
      ''' -display of crosstie bends
      ''' -doublelines/irregular polyline bending radii
      ''' '''</summary>
      Public Shared Property IsOverruling() As Boolean
        Get
          CheckStatus()
          Return mIsOverruling
        End Get
        Set(ByVal Value As Boolean)
          mIsOverruling = Value
        End Set
      End Property

      ''' <summary>
      ''' If not overruling, all modalities are overruled
      ''' '''</summary>
      Public Shared Property Modality() As zalranex.AutoRebar.Rebar.Modality
        Get
          CheckStatus()
          Return mModality
        End Get
        Set(ByVal Value As zalranex.AutoRebar.Rebar.Modality)
          mModality = Value
        End Set
      End Property

      ''' <summary>
      ''' If not overruling, position is overruled
      ''' '''</summary>
      Public Shared Property StirrupHookPosition() As Stirrup.HookMark
        Get
          CheckStatus()
          Return mStirrupHookPosition
        End Get
        Set(ByVal Value As Stirrup.HookMark)
          mStirrupHookPosition = Value
        End Set
      End Property

      ''' <summary>
      ''' Both crosstie angle settings are stored independently and both default to deg135.
      ''' </summary>
      Public Shared Property CrosstieHookAngle1() As Crosstie.HookAngle
        Get
          CheckStatus()
          Return mCrosstieHookAngle1
        End Get
        Set(ByVal Value As Crosstie.HookAngle)
          mCrosstieHookAngle1 = Value
        End Set
      End Property

      Public Shared Property CrosstieHookAngle2() As Crosstie.HookAngle
        Get
          CheckStatus()
          Return mCrosstieHookAngle2
        End Get
        Set(ByVal Value As Crosstie.HookAngle)
          mCrosstieHookAngle2 = Value
        End Set
      End Property

      ''' <summary>
      ''' Takes a bar diameter in model units and returns half of (factor × diameter + diameter).
      ''' The factor is 4 up to and including the 16 mm threshold and 7 above it, giving 2.5·d or
      ''' 4·d. For example, with meters, d = 0.012 gives (0.048 + 0.012) / 2 = 0.030, and d = 0.020
      ''' gives (0.14 + 0.02) / 2 = 0.08.
      ''' </summary>
      Public Shared Function BendingRadius_ud(ByVal diameter_ud As Double) As Double
        Dim bendRadius_ud As Double
        ' The 16 mm threshold is converted into the current model unit so it can be compared with
        ' a diameter given in that unit. With meters as the model unit it is 0.016.
        Dim diameter16mm_ud As Double = zalranex.AutoRebar.Units.Convert(16.0, UnitsValue.Millimeters, Options.Current.Units.ModelUnit)
        ' A diameter exactly equal to the threshold takes the smaller factor of 4.
        If diameter_ud <= diameter16mm_ud Then
          bendRadius_ud = 4.0 * (diameter_ud)
        Else
          bendRadius_ud = 7.0 * (diameter_ud)
        End If
        ' Adding one diameter and halving combines the bend term and the bar diameter into a
        ' single value. This is the value that HookLength_ud adds to the straight part.
        Return (bendRadius_ud + diameter_ud) / 2.0
      End Function

      ''' <summary>
      ''' Returns a hook length in model units as the bend value plus a straight length, never less
      ''' than twice the 50 mm minimum. Trace with meters: d = 0.012 gives bend 0.030 and straight
      ''' max(0.05, 0.06) = 0.06, and the sum 0.09 is raised to 0.10. d = 0.025 gives bend (0.175 +
      ''' 0.025) / 2 = 0.1 and straight 0.125, so the result is 0.225.
      ''' </summary>
      Public Shared Function HookLength_ud(ByVal diameter_ud As Double) As Double
        Dim hookL_ud As Double
        Dim mHookMin_ud As Double = zalranex.AutoRebar.Units.Convert(50.0, UnitsValue.Millimeters, Options.Current.Units.ModelUnit)
        Dim bendRadius_ud As Double
        Dim relLength_ud As Double
        ' The lower bound on the whole hook is 100 mm, expressed in model units.
        hookL_ud = 2.0 * mHookMin_ud
        bendRadius_ud = BendingRadius_ud(diameter_ud)
        ' The straight part is at least 50 mm and otherwise five diameters. The switch happens at
        ' a 10 mm bar, where 5·d equals 50 mm.
        relLength_ud = Math.Max(mHookMin_ud, 5 * diameter_ud)
        Return Math.Max(bendRadius_ud + relLength_ud, hookL_ud)
      End Function
    End Class 'Current.Rebar

    ''' <summary>
    ''' Settings for local dimensions, plus converters from their paper-space text height to model
    ''' units.
    ''' </summary>
    Public Class LocalDimension

      '''<summary>
      ''' Heigth in paper space
      ''' '''</summary>
      Public Shared Property TextHeight_pa() As Double
        Get
          CheckStatus()
          Return mTextHeight_pa
        End Get
        Set(ByVal Value As Double)
          mTextHeight_pa = Value
        End Set
      End Property

      '''<summary>
      ''' the unitar offset is the offset as a multiple of the text height
      ''' '''</summary>
      Public Shared Property UnitarOffset() As Double
        Get
          CheckStatus()
          Return mUnitarOffset
        End Get
        Set(ByVal Value As Double)
          mUnitarOffset = Value
        End Set
      End Property

      ''' <summary>
      ''' Three independent flags, one per angle. By default 90 and 135 are hidden while 45 is
      ''' shown.
      ''' </summary>
      Public Shared Property Hide45() As Boolean
        Get
          CheckStatus()
          Return mHide45
        End Get
        Set(ByVal Value As Boolean)
          mHide45 = Value
        End Set
      End Property

      Public Shared Property Hide90() As Boolean
        Get
          CheckStatus()
          Return mHide90
        End Get
        Set(ByVal Value As Boolean)
          mHide90 = Value
        End Set
      End Property

      Public Shared Property Hide135() As Boolean
        Get
          CheckStatus()
          Return mHide135
        End Get
        Set(ByVal Value As Boolean)
          mHide135 = Value
        End Set
      End Property

      Public Shared Property IncludeThickness() As Boolean
        Get
          CheckStatus()
          Return mIncludeThickness
        End Get
        Set(ByVal Value As Boolean)
          mIncludeThickness = Value
        End Set
      End Property

      ''' <summary>
      ''' Convert model units to the local dimension unit
      ''' </summary>
      ''' <returns>Conversion factor</returns>
      Public Shared Function Factor() As Double
        Factor = zalranex.AutoRebar.Units.Convert(1.0, Options.Current.Units.ModelUnit, Options.Current.Units.LocalDimensionUnit)
      End Function

      ''' <summary>
      ''' Retrieves the TextHeigth in drawing units
      ''' </summary>
      Public Shared Function TextHeight_ud() As Double
        ' Multiplies the paper height by Current.Scale while still in the layout unit, then
        ' converts to the model unit. With defaults, 50 × 2.0 = 100 mm becomes 0.1 m.
        TextHeight_ud = zalranex.AutoRebar.Units.Convert(Options.Current.Scale * TextHeight_pa, Options.Current.Units.LayoutUnit, Options.Current.Units.ModelUnit)
      End Function
      ''' <summary>
      ''' Same conversion, but the caller supplies the scale, so Current.Scale is not read.
      ''' </summary>
      Public Shared Function TextHeight_ud(ByVal scale As Double) As Double
        TextHeight_ud = zalranex.AutoRebar.Units.Convert(scale * TextHeight_pa, Options.Current.Units.LayoutUnit, Options.Current.Units.ModelUnit)
      End Function
    End Class ' Current.LocalDimension

    ''' <summary>
    ''' Settings for bar marks. Their Display flags are stored separately from the MarkCall flags of
    ''' the same names.
    ''' </summary>
    Public Class Mark
      ''' <summary>
      ''' Text heigth of the bend, length and extension marks in paper space
      ''' </summary>
      Public Shared Property TextHeight_pa() As Double
        Get
          CheckStatus()
          Return mMarkTextHeight_pa
        End Get
        Set(ByVal Value As Double)
          mMarkTextHeight_pa = Value
        End Set
      End Property

      ''' <summary>
      ''' Integer setting with a default of 1. Nothing in this class checks the value or constrains
      ''' its range.
      ''' </summary>
      Public Shared Property StartingMark() As Integer
        Get
          CheckStatus()
          Return mStartingMark
        End Get
        Set(ByVal Value As Integer)
          mStartingMark = Value
        End Set
      End Property
      ''' <summary>
      ''' Scales the mark text height by Current.Scale, then converts from layout to model units.
      ''' With defaults, 50 × 3.0 = 150 mm becomes 0.15 m.
      ''' </summary>
      Public Shared Function TextHeight_ud() As Double
        TextHeight_ud = zalranex.AutoRebar.Units.Convert(Options.Current.Scale * TextHeight_pa, Options.Current.Units.LayoutUnit, Options.Current.Units.ModelUnit)
      End Function
      ''' <summary>
      ''' Overload that takes the scale from the caller instead of Current.Scale.
      ''' </summary>
      Public Shared Function TextHeight_ud(ByVal scale As Double) As Double
        TextHeight_ud = zalranex.AutoRebar.Units.Convert(scale * TextHeight_pa, Options.Current.Units.LayoutUnit, Options.Current.Units.ModelUnit)
      End Function

      Public Shared Property DisplayN() As Boolean
        Get
          CheckStatus()
          Return mDisplayN
        End Get
        Set(ByVal Value As Boolean)
          mDisplayN = Value
        End Set
      End Property

      Public Shared Property DisplayL() As Boolean
        Get
          CheckStatus()
          Return mDisplayL
        End Get
        Set(ByVal Value As Boolean)
          mDisplayL = Value
        End Set
      End Property

      Public Shared Property DisplayE() As Boolean
        Get
          CheckStatus()
          Return mDisplayE
        End Get
        Set(ByVal Value As Boolean)
          mDisplayE = Value
        End Set
      End Property
    End Class

    ''' <summary>
    ''' Every size here is a read-only constant from Defaults.BendingSchedule, in the layout unit.
    ''' Each _ud helper multiplies by the given scale and converts to the model unit, so only the
    ''' unit lookup triggers the options load.
    ''' </summary>
    Public Class BendingSchedule
      Public Shared ReadOnly Property TableTextHeigh_pa() As Double
        Get
          Return Options.Defaults.BendingSchedule.TableTextHeigh_pa
        End Get
      End Property

      Public Shared ReadOnly Property LocalDimensionTextHeigh_pa() As Double
        Get
          Return Options.Defaults.BendingSchedule.LocalDimensionTextHeigh_pa
        End Get
      End Property
      Public Shared ReadOnly Property Gap_pa() As Double
        Get
          Return Options.Defaults.BendingSchedule.Gap_pa
        End Get
      End Property
      Public Shared ReadOnly Property MiniatureCellHeigth_pa() As Double
        Get
          Return Options.Defaults.BendingSchedule.mMiniatureCellHeigth_pa
        End Get
      End Property
      Public Shared ReadOnly Property MiniatureCellWidth_pa() As Double
        Get
          Return Options.Defaults.BendingSchedule.mMiniatureCellWidth_pa
        End Get
      End Property

      ''' <summary>
      ''' With the default units and a scale of 50, 3.0 mm on paper becomes 150 mm, which is 0.15 m
      ''' in the model.
      ''' </summary>
      Public Shared Function TableTextHeigh_ud(ByVal scale As Double) As Double
        Return zalranex.AutoRebar.Units.Convert(scale * TableTextHeigh_pa, Options.Current.Units.LayoutUnit, Options.Current.Units.ModelUnit)
      End Function

      Public Shared Function LocalDimensionTextHeight_ud(ByVal scale As Double) As Double
        Return zalranex.AutoRebar.Units.Convert(scale * LocalDimensionTextHeigh_pa, Options.Current.Units.LayoutUnit, Options.Current.Units.ModelUnit)
      End Function

      ''' <summary>
      ''' With the default units and a scale of 50, the 2.0 mm gap becomes 0.1 m in the model.
      ''' </summary>
      Public Shared Function Gap_ud(ByVal scale As Double) As Double
        Return zalranex.AutoRebar.Units.Convert(scale * Gap_pa, Options.Current.Units.LayoutUnit, Options.Current.Units.ModelUnit)
      End Function
      ''' <summary>
      ''' With the default units and a scale of 50, the 25 by 50 mm miniature cell becomes 1.25 by
      ''' 2.5 m. The width helper below uses the same formula.
      ''' </summary>
      Public Shared Function MiniatureCellHeigth_ud(ByVal scale As Double) As Double
        Return zalranex.AutoRebar.Units.Convert(scale * MiniatureCellHeigth_pa, Options.Current.Units.LayoutUnit, Options.Current.Units.ModelUnit)
      End Function
      Public Shared Function MiniatureCellWidth_ud(ByVal scale As Double) As Double
        Return zalranex.AutoRebar.Units.Convert(scale * MiniatureCellWidth_pa, Options.Current.Units.LayoutUnit, Options.Current.Units.ModelUnit)
      End Function
    End Class ' Current.BendingSchedule

    ''' <summary>
    ''' Flags for which values a mark call shows. They are backed by the mCall fields, not by the
    ''' Mark Display fields.
    ''' </summary>
    Public Class MarkCall
      Public Shared Property DisplayD() As Boolean
        Get
          CheckStatus()
          Return mCallDisplayD
        End Get
        Set(ByVal Value As Boolean)
          mCallDisplayD = Value
        End Set
      End Property
      Public Shared Property DisplayN() As Boolean
        Get
          CheckStatus()
          Return mCallDisplayN
        End Get
        Set(ByVal Value As Boolean)
          mCallDisplayN = Value
        End Set
      End Property
      Public Shared Property DisplayL() As Boolean
        Get
          CheckStatus()
          Return mCallDisplayL
        End Get
        Set(ByVal Value As Boolean)
          mCallDisplayL = Value
        End Set
      End Property
      Public Shared Property DisplayE() As Boolean
        Get
          CheckStatus()
          Return mCallDisplayE
        End Get
        Set(ByVal Value As Boolean)
          mCallDisplayE = Value
        End Set
      End Property
      Public Shared Property DisplayNotes() As Boolean
        Get
          CheckStatus()
          Return mCallDisplayNotes
        End Get
        Set(ByVal Value As Boolean)
          mCallDisplayNotes = Value
        End Set
      End Property
    End Class 'Current.MarkCall

    ''' <summary>
    ''' Only CrossHairs is a stored, loaded setting here. The three factors are fixed constants read
    ''' straight from Defaults.SecBars.
    ''' </summary>
    Public Class SecBars
      Public Shared Property CrossHairs() As CrossHairsEnum
        Get
          CheckStatus()
          Return mCrossHair
        End Get
        Set(ByVal Value As CrossHairsEnum)
          mCrossHair = Value
        End Set
      End Property
      Public Shared ReadOnly Property WidthFactor() As Double
        Get
          Return Options.Defaults.SecBars.widthFactor
        End Get
      End Property
      Public Shared ReadOnly Property HeigthFactor() As Double
        Get
          Return Options.Defaults.SecBars.heightFactor
        End Get
      End Property
      Public Shared ReadOnly Property CrossFactor() As Double
        Get
          Return Options.Defaults.SecBars.crossFactor
        End Get
      End Property
    End Class ' Current.SecBars

  End Class 'Current

  ''' <summary>
  ''' Fallback values. Scale and ScaleForBendingSchedule are shared fields, so unlike the constants
  ''' in the nested classes they can be reassigned at run time.
  ''' </summary>
  Public Class Defaults
    'To avoid using always the long Options.Defaults.xx.yy it is possible to use "shared" variables
    Public Shared Scale As Double = 50.0
    '''<summary>
    ''' Default value of the scale for the offset of the lines for bendingschedule
    ''' '''</summary>
    Public Shared ScaleForBendingSchedule As Double = 50.0

    ''' <summary>
    ''' The default model unit is meters, while layout, local dimensions, diameters, total lengths
    ''' and spacing use millimeters. Extension uses meters.
    ''' </summary>
    Public Class Units
      Public Const LayoutUnit As UnitsValue = UnitsValue.Millimeters
      Public Const ModelUnit As UnitsValue = UnitsValue.Meters
      Public Const LocalDimensionUnit As UnitsValue = UnitsValue.Millimeters
      Public Const RebarDiameterUnit As UnitsValue = UnitsValue.Millimeters
      Public Const RebarTotalLengthUnit As UnitsValue = UnitsValue.Millimeters
      Public Const SpacingUnit As UnitsValue = UnitsValue.Millimeters
      Public Const ExtensionUnit As UnitsValue = UnitsValue.Meters
      Public Const UnitOfMass As UnitsOfMass = UnitsOfMass.Kilograms
    End Class 'Defaults.Units

    ''' <summary>
    ''' Byte constants for decimal digits. Extension and single-bar mass keep two decimals, and the
    ''' rest are shown as whole numbers.
    ''' </summary>
    Public Class Digits
      Public Const LocalDimensionDigits As Byte = 0
      Public Const RebarDiameterDigits As Byte = 0
      Public Const RebarTotalLengthDigits As Byte = 0
      Public Const SpacingDigits As Byte = 0
      Public Const ExtensionDigits As Byte = 2
      Public Const SingleRebarMassDigits As Byte = 2
    End Class

    Public Class Font
      Public Const TypeFace As String = "ISOCPEUR"
      Public Const Bold As Boolean = False
      Public Const Italic As Boolean = False
    End Class

    ''' <summary>
    ''' By default overruling is on, bars are drawn in DoubleLine modality, stirrup hooks use
    ''' TopLeft and both crosstie hooks use 135 degrees.
    ''' </summary>
    Public Class Rebar
      Public Const IncludeLocalDimensions As Boolean = True
      Public Const IsOverruling As Boolean = True
      Public Const Modality As zalranex.AutoRebar.Rebar.Modality = zalranex.AutoRebar.Rebar.Modality.DoubleLine
      Public Const StirrupHookPosition As Stirrup.HookMark = Stirrup.HookMark.TopLeft
      Public Const CrosstieHookAngle1 As Crosstie.HookAngle = Crosstie.HookAngle.deg135
      Public Const CrosstieHookAngle2 As Crosstie.HookAngle = Crosstie.HookAngle.deg135
    End Class

    Public Class LocalDimension
      Public Const TextHeight_pa As Double = 2.0
      Public Const UnitarOffset As Double = 0.3
      Public Const Hide45 As Boolean = False
      Public Const Hide90 As Boolean = True
      Public Const Hide135 As Boolean = True
      Public Const IncludeThickness As Boolean = False
    End Class

    ''' <summary>
    ''' Paper-space mark text height of 3.0 in the layout unit, with numbering starting at 1 and the
    ''' N, L and E values all shown.
    ''' </summary>
    Public Class Mark
      Public Const TextHeigth_pa As Double = 3.0
      Public Const StartingMark As Integer = 1

      Public Const DisplayL As Boolean = True
      Public Const DisplayN As Boolean = True
      Public Const DisplayE As Boolean = True
    End Class

    ''' <summary>
    ''' Paper-space sizes in the layout unit, read only through Current.BendingSchedule, which
    ''' scales and converts them on request.
    ''' </summary>
    Public Class BendingSchedule
      Public Const TableTextHeigh_pa As Double = 3.0
      Public Const LocalDimensionTextHeigh_pa As Double = 1.5
      Public Const Gap_pa As Double = 2.0
      Public Const mMiniatureCellHeigth_pa As Double = 25.0
      Public Const mMiniatureCellWidth_pa As Double = 50.0
    End Class

    ''' <summary>
    ''' By default a mark call shows only the diameter.
    ''' </summary>
    Public Class MarkCall
      Public Const DisplayD As Boolean = True 'diameter
      Public Const DisplayL As Boolean = False 'length of bar when composed
      Public Const DisplayN As Boolean = False 'bar
      Public Const DisplayE As Boolean = False 'extension
      Public Const DisplayNotes As Boolean = False 'notes
    End Class

    ''' <summary>
    ''' Default crosshair style and the constant factors that Current.SecBars exposes as read-only
    ''' values.
    ''' </summary>
    Public Class SecBars
      Public Const CrossHairs As Options.CrossHairsEnum = CrossHairsEnum.externalPlus
      Public Const widthFactor As Double = 2.0
      Public Const heightFactor As Double = 3.0
      Public Const crossFactor As Double = 2.0
    End Class
  End Class
  ''' <summary>
  ''' Explicit values keep each member's number fixed even if the members are reordered.
  ''' </summary>
  Public Enum CrossHairsEnum
    none = 0
    internalCross = 1
    externalCross = 2
    internalPlus = 3
    externalPlus = 4
  End Enum


End Class 'Options
