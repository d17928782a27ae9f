''' <summary>
''' Each member is a position in the application's XData buffer. Reordering or inserting members
''' shifts every stored field after it.
''' </summary>
Public Enum IndiceXdataCall
    AppName         'THIS FIELD IS MANDATORY AND MUST BE THE FIRST
    DisplayD
    DisplayN
    DisplayL
    DisplayE
    DisplayNotes
    MarkHandle
    Scale
End Enum

Public Enum IndiceXdataMark
    AppName         'THIS FIELD IS MANDATORY AND MUST BE THE FIRST
    MarkNumber
    RebarHandle1
    IsVariable
    RebarHandle2
    Description
    Scale
    n
    a
    b
    Spacing
    IsConnectedToDimension
    ''' <summary>
    ''' The explicit 12 matches the implicit sequence, and DimensionHandle follows as 13.
    ''' </summary>
    Extension = 12
    DimensionHandle
End Enum

Public Enum UnitsOfMass
    Kilograms
    Pounds
End Enum

Public Enum indiceXdataBarra
    NomeApplicazione
    Diameter_ud
    Modality
    IncludeLocalDimensions
    Scale
    Direction
    Hide45
    Hide90
    Hide135
    SpecialEnd1
    SpecialEnd2
End Enum

Public Enum todo
    spacing
    number
End Enum
