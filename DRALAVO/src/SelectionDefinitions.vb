''' <summary>
''' Pairs a data source with its display and value member names.
''' </summary>
Public Module SelectionDefinitions
    Public Structure SelectionDef
        Dim DataTbl As Object
        Dim DisplayMember, ValueMember As String
    End Structure
End Module
