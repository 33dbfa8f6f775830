''' <summary>
''' Bundles a name, a TItemType, a TagType and an untyped Tag object; Dim fields in a structure are
''' public.
''' </summary>
Public Structure ControlTag
    Dim Name As String
    Dim ItemType As TItemType
    Dim Type As TagType
    Dim Tag As Object
End Structure
