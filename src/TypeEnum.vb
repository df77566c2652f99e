Namespace GalroRix
''' <summary>
''' Empty is zero, so it is the value any unassigned TypeEnum field or variable holds.
''' </summary>
Public Enum TypeEnum
    Empty = 0

    Main = 1
End Enum
End Namespace
