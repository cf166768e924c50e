''' <summary>
''' Format strings for currency and for grouped two-decimal numbers.
''' </summary>
Public Class NumberHelper

#Region "Constants"

    Public Const CurrencyFormat As String = "$#,##0.00"

    Public Const NumberFormat As String = "#,##0.00"

#End Region

End Class
