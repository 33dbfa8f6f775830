''' <summary>
''' Two-state setting numbered implicitly: Enabled is 0 and Disabled is 1.
''' </summary>
Public Enum PermisionType
    Enabled
    Disabled
End Enum
