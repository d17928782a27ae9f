''' <summary>
''' Persists the add-in's option settings as a flat binary record in a file beside the application.
''' CreateDefaultOptionsFile writes the record from Options.Defaults and a few literals.
''' ReadOptionsFromFile fills Options.Current from that record, and WriteOptionsToFile saves
''' Options.Current back. The record has no field names or version, so all three methods must handle
''' the same fields in the same order with the same binary types. Reading and writing both create
''' the default file first when none exists, and a read that throws replaces the file with defaults.
''' </summary>
Public Class Files


    ''' <summary>
    ''' The path is recomputed on each call from the application's directory and
    ''' Constants.OptionsFileName, joined with a backslash, so all three methods address the same
    ''' file.
    ''' </summary>
    Public Shared Function OptionsFullPathFileName() As String
        OptionsFullPathFileName = My.Application.Info.DirectoryPath & "\" & Constants.OptionsFileName
    End Function

    ''' <summary>
    ''' Nothing is written when the file exists, so existing settings are not reset here; replacing
    ''' a damaged file relies on ReadOptionsFromFile deleting it first.
    ''' </summary>
    Public Shared Sub CreateDefaultOptionsFile()
        If System.IO.File.Exists(OptionsFullPathFileName) Then
            Exit Sub
        End If

        ' CreateNew throws if the file appears between the Exists check and this line, and that
        ' exception goes to the caller.
        Dim nStream As New System.IO.FileStream(OptionsFullPathFileName, IO.FileMode.CreateNew)
        ' Field sizes follow the written types: Integer values take 4 bytes, the Byte digit
        ' counts 1 byte, Double 8 bytes and Boolean 1 byte. Strings take a length
        ' prefix plus the text. Options.Defaults.Scale must be a Double because the reader takes
        ' it with ReadDouble.
        Dim nWriter As New System.IO.BinaryWriter(nStream)

        ' Units
        nWriter.Write(4)        ' Layout (mm)
        nWriter.Write(6)        ' Model (meters)
        nWriter.Write(4)        ' local dimensions (mm)
        nWriter.Write(4)        ' rebar diameter (mm)
        nWriter.Write(4)        ' total length of bars (mm)
        nWriter.Write(4)        ' spacing (mm)
        nWriter.Write(6)        ' extension (meters)
        ' The eighth Int32 ends the units block at byte 32 (8 × 4), where the digit counts begin.
        nWriter.Write(0)        ' mass unit

        ' Digits
        nWriter.Write(Options.Defaults.Digits.LocalDimensionDigits)        ' local dimensions.
        nWriter.Write(Options.Defaults.Digits.RebarDiameterDigits)        ' rebar diameter.
        nWriter.Write(Options.Defaults.Digits.RebarTotalLengthDigits)        ' total length of bars.
        nWriter.Write(Options.Defaults.Digits.SpacingDigits)        ' spacing.
        nWriter.Write(Options.Defaults.Digits.ExtensionDigits)        ' extension.
        ' The reader takes each digit count with ReadByte, so its six counts occupy bytes 32 to
        ' 37, and the scale Double fills bytes 38 to 45.
        nWriter.Write(Options.Defaults.Digits.SingleRebarMassDigits)        ' single rebar mass.

        ' Scale
        nWriter.Write(Options.Defaults.Scale)

        ' Font
        nWriter.Write(Options.Defaults.Font.TypeFace)
        ' The typeface string's length prefix varies with the text, so every field after it sits
        ' at a varying offset and can only be found by reading in this order.
        nWriter.Write(Options.Defaults.Font.Bold)
        nWriter.Write(Options.Defaults.Font.Italic)

        ' Rebar
        nWriter.Write(Options.Defaults.Rebar.IncludeLocalDimensions)         ' Include local dimensions.
        nWriter.Write(Options.Defaults.Rebar.IsOverruling)         ' Is overruling
        ' These slots are Integer literals rather than Options.Defaults values, and each writes 4
        ' bytes for a ReadInt32 that casts it to Rebar.Modality, Stirrup.HookMark or
        ' Crosstie.HookAngle.
        nWriter.Write(3)            ' Modality
        nWriter.Write(0)            ' Stirrup hook position
        nWriter.Write(2)            ' Crosstie Hook Angle1
        nWriter.Write(2)            ' Crosstie Hook Angle2

        ' SecBars
        nWriter.Write(4)

        ' Dim
        nWriter.Write(Options.Defaults.LocalDimension.TextHeight_pa)         ' TextHeightPlotted
        ' The reader takes both of these with ReadDouble, so the defaults must write as 8-byte
        ' Doubles.
        nWriter.Write(Options.Defaults.LocalDimension.UnitarOffset)          ' UnitarOffset
        nWriter.Write(Options.Defaults.LocalDimension.Hide45)        ' Hide45
        nWriter.Write(Options.Defaults.LocalDimension.Hide90)         ' Hide90
        nWriter.Write(Options.Defaults.LocalDimension.Hide135)         ' Hide135

        ' Mark
        nWriter.Write(Options.Defaults.Mark.TextHeigth_pa)         ' TextHeightPLotted
        ' StartingMark is read back with ReadInt32, so its default must write as a 4-byte Integer;
        ' TextHeigth_pa is read as a Double into Mark.TextHeight_pa.
        nWriter.Write(Options.Defaults.Mark.StartingMark)            ' Starting mark
        nWriter.Write(Options.Defaults.Mark.DisplayN)         ' Display N
        nWriter.Write(Options.Defaults.Mark.DisplayL)         ' Display L
        nWriter.Write(Options.Defaults.Mark.DisplayE)         ' Display E

        ' Call
        nWriter.Write(Options.Defaults.MarkCall.DisplayD)         ' Display D
        nWriter.Write(Options.Defaults.MarkCall.DisplayN)        ' Display N
        nWriter.Write(Options.Defaults.MarkCall.DisplayL)        ' Display L
        nWriter.Write(Options.Defaults.MarkCall.DisplayE)        ' Display E
        nWriter.Write(Options.Defaults.MarkCall.DisplayNotes)        ' Display notes

        nWriter.Close()
        nStream.Close()

    End Sub

    ''' <summary>
    ''' Read position is the only link between a value and its field, so one missing or extra field
    ''' shifts every field after it.
    ''' </summary>
    Public Shared Sub ReadOptionsFromFile()
        If Not IO.File.Exists(OptionsFullPathFileName) Then
            ' Creating the defaults first lets the Open below succeed when the program runs for
            ' the first time.
            CreateDefaultOptionsFile()
        End If

        ' read from file
        Dim nStream As New System.IO.FileStream(OptionsFullPathFileName, IO.FileMode.Open)
        Dim nReader As New System.IO.BinaryReader(nStream)

        ' Only the reads are guarded, and a failure to open the stream goes to the caller. If a
        ' file ends before its last field, a read throws EndOfStreamException and the catch
        ' replaces the file with defaults. A field inserted in the middle of the layout reads
        ' shifted bytes without throwing.
        Try
            ' units
            Options.Current.Units.LayoutUnit = CType(nReader.ReadInt32, Autodesk.AutoCAD.DatabaseServices.UnitsValue)
            Options.Current.Units.ModelUnit = CType(nReader.ReadInt32, Autodesk.AutoCAD.DatabaseServices.UnitsValue)
            Options.Current.Units.LocalDimensionUnit = CType(nReader.ReadInt32, Autodesk.AutoCAD.DatabaseServices.UnitsValue)
            Options.Current.Units.RebarDiameterUnit = CType(nReader.ReadInt32, Autodesk.AutoCAD.DatabaseServices.UnitsValue)
            Options.Current.Units.RebarTotalLengthUnit = CType(nReader.ReadInt32, Autodesk.AutoCAD.DatabaseServices.UnitsValue)
            Options.Current.Units.SpacingUnit = CType(nReader.ReadInt32, Autodesk.AutoCAD.DatabaseServices.UnitsValue)
            Options.Current.Units.ExtensionUnit = CType(nReader.ReadInt32, Autodesk.AutoCAD.DatabaseServices.UnitsValue)
            Options.Current.Units.UnitOfMass = CType(nReader.ReadInt32, UnitsOfMass)

            ' digits
            Options.Current.Digits.LocalDimensionDigits = nReader.ReadByte
            Options.Current.Digits.RebarDiameterDigits = nReader.ReadByte
            Options.Current.Digits.RebarTotalLengthDigits = nReader.ReadByte
            Options.Current.Digits.SpacingDigits = nReader.ReadByte
            Options.Current.Digits.ExtensionDigits = nReader.ReadByte
            Options.Current.Digits.SingleRebarMassDigits = nReader.ReadByte

            ' scale
            Options.Current.Scale = nReader.ReadDouble

            ' font
            Options.Current.Font.TypeFace = nReader.ReadString
            Options.Current.Font.Bold = nReader.ReadBoolean
            Options.Current.Font.Italic = nReader.ReadBoolean

            ' rebar
            Options.Current.Rebar.IncludeLocalDimensions = nReader.ReadBoolean
            Options.Current.Rebar.IsOverruling = nReader.ReadBoolean
            ' CType on an enum keeps any integer, so an unknown value from the file is stored
            ' without error.
            Options.Current.Rebar.Modality = CType(nReader.ReadInt32, Rebar.Modality)
            Options.Current.Rebar.StirrupHookPosition = CType(nReader.ReadInt32, Stirrup.HookMark)
            Options.Current.Rebar.CrosstieHookAngle1 = CType(nReader.ReadInt32, Crosstie.HookAngle)
            Options.Current.Rebar.CrosstieHookAngle2 = CType(nReader.ReadInt32, Crosstie.HookAngle)

            ' secbars
            Options.Current.SecBars.CrossHairs = CType(nReader.ReadInt32, Options.CrossHairsEnum)

            ' dim
            Options.Current.LocalDimension.TextHeight_pa = nReader.ReadDouble
            Options.Current.LocalDimension.UnitarOffset = nReader.ReadDouble
            Options.Current.LocalDimension.Hide45 = nReader.ReadBoolean
            Options.Current.LocalDimension.Hide90 = nReader.ReadBoolean
            Options.Current.LocalDimension.Hide135 = nReader.ReadBoolean

            ' Mark
            Options.Current.Mark.TextHeight_pa = nReader.ReadDouble
            Options.Current.Mark.StartingMark = nReader.ReadInt32
            Options.Current.Mark.DisplayN = nReader.ReadBoolean
            Options.Current.Mark.DisplayL = nReader.ReadBoolean
            Options.Current.Mark.DisplayE = nReader.ReadBoolean

            ' call
            Options.Current.MarkCall.DisplayD = nReader.ReadBoolean
            Options.Current.MarkCall.DisplayN = nReader.ReadBoolean
            Options.Current.MarkCall.DisplayL = nReader.ReadBoolean
            Options.Current.MarkCall.DisplayE = nReader.ReadBoolean
            Options.Current.MarkCall.DisplayNotes = nReader.ReadBoolean

            nReader.Close()
            nStream.Close()

        Catch ex As Exception
            ' Fields assigned before the failure remain in Options.Current until the reread
            ' overwrites them. The handles are closed first so the file can be deleted.
            nReader.Close()
            nStream.Close()
            ' a damaged file is replaced by the defaults
            IO.File.Delete(OptionsFullPathFileName)
            CreateDefaultOptionsFile()
            ' The reread loads the fresh defaults into Options.Current, so the default record must
            ' be readable in this same order.
            ReadOptionsFromFile()
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors the reader's order and field widths one field at a time.
    ''' </summary>
    Public Shared Sub WriteOptionsToFile()
        If Not IO.File.Exists(OptionsFullPathFileName) Then
            ' A missing file is created from defaults only so that FileMode.Open below finds it;
            ' those bytes are then overwritten.
            CreateDefaultOptionsFile()
        End If

        Dim nStream As New System.IO.FileStream(OptionsFullPathFileName, IO.FileMode.Open)
        ' FileMode.Open keeps the existing file, and the writer starts at byte 0, writing over the
        ' old record in place.
        Dim nWriter As New System.IO.BinaryWriter(nStream)

        ' units
        nWriter.Write(CType(Options.Current.Units.LayoutUnit, Integer))
        ' Each enum is cast to Integer so that it takes the 4 bytes that ReadInt32 consumes.
        nWriter.Write(CType(Options.Current.Units.ModelUnit, Integer))
        nWriter.Write(CType(Options.Current.Units.LocalDimensionUnit, Integer))
        nWriter.Write(CType(Options.Current.Units.RebarDiameterUnit, Integer))
        nWriter.Write(CType(Options.Current.Units.RebarTotalLengthUnit, Integer))
        nWriter.Write(CType(Options.Current.Units.SpacingUnit, Integer))
        nWriter.Write(CType(Options.Current.Units.ExtensionUnit, Integer))
        nWriter.Write(CType(Options.Current.Units.UnitOfMass, Integer))

        ' digits
        nWriter.Write(Options.Current.Digits.LocalDimensionDigits)
        nWriter.Write(Options.Current.Digits.RebarDiameterDigits)
        nWriter.Write(Options.Current.Digits.RebarTotalLengthDigits)
        nWriter.Write(Options.Current.Digits.SpacingDigits)
        nWriter.Write(Options.Current.Digits.ExtensionDigits)
        nWriter.Write(Options.Current.Digits.SingleRebarMassDigits)

        ' scale
        nWriter.Write(Options.Current.Scale)

        ' font
        nWriter.Write(Options.Current.Font.TypeFace)
        nWriter.Write(Options.Current.Font.Bold)
        nWriter.Write(Options.Current.Font.Italic)

        ' rebar
        nWriter.Write(Options.Current.Rebar.IncludeLocalDimensions)
        nWriter.Write(Options.Current.Rebar.IsOverruling)
        nWriter.Write(CType(Options.Current.Rebar.Modality, Integer))
        nWriter.Write(CType(Options.Current.Rebar.StirrupHookPosition, Integer))
        nWriter.Write(CType(Options.Current.Rebar.CrosstieHookAngle1, Integer))
        nWriter.Write(CType(Options.Current.Rebar.CrosstieHookAngle2, Integer))

        ' secbars
        nWriter.Write(CType(Options.Current.SecBars.CrossHairs, Integer))

        ' dim
        nWriter.Write(Options.Current.LocalDimension.TextHeight_pa)
        nWriter.Write(Options.Current.LocalDimension.UnitarOffset)
        nWriter.Write(Options.Current.LocalDimension.Hide45)
        nWriter.Write(Options.Current.LocalDimension.Hide90)
        nWriter.Write(Options.Current.LocalDimension.Hide135)

        ' Mark
        nWriter.Write(Options.Current.Mark.TextHeight_pa)
        nWriter.Write(Options.Current.Mark.StartingMark)
        nWriter.Write(Options.Current.Mark.DisplayN)
        nWriter.Write(Options.Current.Mark.DisplayL)
        nWriter.Write(Options.Current.Mark.DisplayE)

        ' call
        nWriter.Write(Options.Current.MarkCall.DisplayD)
        nWriter.Write(Options.Current.MarkCall.DisplayN)
        nWriter.Write(Options.Current.MarkCall.DisplayL)
        nWriter.Write(Options.Current.MarkCall.DisplayE)
        nWriter.Write(Options.Current.MarkCall.DisplayNotes)
        ' Closing the writer flushes the buffered record before the stream is released.
        nWriter.Close()
        nStream.Close()

    End Sub

End Class
