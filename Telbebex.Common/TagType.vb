' Six tag kinds used by ControlTag, numbered 0 through 5 in declaration order.
Option Explicit On

Public Enum TagType
    SetExpresion1
    SetExpresion2
    SetValue1
    SetValue2
    SetValue3
    SetValue4
End Enum
