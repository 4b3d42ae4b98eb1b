''' <summary>
''' Application kinds and the Failure/Success result that functions return.
''' </summary>
Public Enum LEAPApplications
    None = 0
    Documents = 1
    FourD = 3
    OfficeDocuments = 4
    Cloud = 5
End Enum

Public Enum FunctionResult As Integer
    Failure = -1
    Success = 0
End Enum
