''' <summary>
''' Numeric codes for save operations; the value 7 is not defined.
''' </summary>
Public Module Saving
    Public Enum SaveType
        Add = 1
        Edit = 2
        Delete = 3
        MoveUp = 4
        MoveDown = 5
        Cut = 6
        DocCancel = 8
        Revision = 9
    End Enum
End Module
