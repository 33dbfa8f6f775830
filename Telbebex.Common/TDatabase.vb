' Enumerates seventeen Byte-valued members, numbered in declaration order from None at 0 through
' UsersSecurity at 16.
Option Explicit On

Public Enum TDatabase As Byte
    None
    Currencies
    CurrenciesHistory
    Goods
    GoodsGroups
    Objects
    ObjectsGroups
    Operations
    Partners
    PartnersGroups
    Payments
    Registration
    Store
    System
    Users
    UsersGroups
    UsersSecurity
End Enum
