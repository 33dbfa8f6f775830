' Stand-in for the Crystal Reports renderer's CrystalDecisions.Shared assembly, which no package
' registry serves: only the enum and the members that CommonModule.DiscountRounding names.
Public Enum RoundingFormat
    RoundToUnit
    RoundToTenth
    RoundToHundredth
    RoundToThousandth
    RoundToTenThousandth
    RoundToHundredThousandth
    RoundToMillionth
End Enum
