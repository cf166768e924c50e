' Declares, inside Tenants, a two-valued enum: Rent as 0, Total as 1.
Partial Public Class Tenants

    Public Enum BalanceFilterType
        Rent = 0
        Total = 1
    End Enum

End Class
