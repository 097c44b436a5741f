' Stand-in for Infragistics.Win.UltraWinMaskedEdit: how a partly typed date is completed.
Namespace Infragistics.Win.UltraWinMaskedEdit

    Public Enum AutoFillDate
        None
        Year
        MonthAndYear
    End Enum

End Namespace
