''' <summary>
''' How mixture fractions are given: by mass or by moles.
''' </summary>
Public Enum CSolutionType
    eMass = 0
    eMolar = 1
End Enum
