' Enumerates price kinds, from fixed prices and discounts to points conversions.
Namespace GalvoLor
Public Enum PriceType
    Unknown
    PriceToUse
    DollarOff
    PercentOff
    ApplyDiscountCode
    ConvertPriceToPoints
    DiscountConvertPoints
    UsePriceAsPointsCode
End Enum
End Namespace
