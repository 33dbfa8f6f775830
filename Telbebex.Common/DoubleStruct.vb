''' <summary>
''' Holds one good's code, name, price and quantity, with price and quantity stored as text rather
''' than numbers.
''' </summary>
Public Structure BONElement
    Public GoodCode As String
    Public GoodName As String
    Public Price As String
    Public Quantity As String
End Structure

Public Enum enNomencGroups
    Goods
    Partners
    Objects
    Users
End Enum
