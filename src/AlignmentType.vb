''' <summary>
''' What the orbit aligns with at the end of a navigation.
''' </summary>
Public Enum AlignmentType
    Child
    Parent
End Enum
