' Lists the kinds of item a ControlTag can carry, numbered implicitly from TextBox at 0 to
' PaymentType at 22, so inserting a member renumbers every later one.
Option Explicit On

Public Enum TItemType
    TextBox
    ComboBox
    OnlyNumberTextBox
    ComboOnlyNumberTextBox
    DocumentNumberRestrict
    DateRestrict
    GoodsCode
    GoodsName
    GoodsGroup
    PartnerCode
    PartnerCompany
    PartnerMOL
    PartnerGroup
    UserCode
    UserName
    UserGroup
    ObjectsCode
    ObjectsName
    ObjectsGroup
    ObjectsCombo
    OneDate
    DateTimeRestrict
    PaymentType
End Enum
