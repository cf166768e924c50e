' Fetches vendor check detail lines posted to one GL account within a date range, optionally
' narrowed to one property and one vendor. Each line comes back with its parent check, property
' short name and unit name embedded. GetCheckDetails builds the whole query into a GET path and
' fills ReturnDataAsJSON from the returned list. CheckDetailsModel, Check, Properties and Units
' receive the embedded parts.
Imports RenriBex
Imports Newtonsoft.Json

Public Class CheckDetails
    Public Function GetCheckDetails(RestURL As String, APIToken As String, StartDate As DateTime, EndDate As DateTime, GLAccountID As Integer, Optional PropertyID As Integer = -1, Optional VendorID As Integer = -1) As PFDataResponse(Of CheckDetailsModel)
        Dim RMapiHelp As New RentManagerAPIHelper
        Dim Path As String
        Dim dt As New DataTable
        ' -1 means no filter: each optional clause is added only when its argument differs from
        ' -1. Passing PropertyID 12 appends ;PropertyID,eq,12, while the default adds nothing.
        ' Check.AccountID stands for the vendor because only checks of account type Vendor match.
        Path = "/CheckDetails/Search?embeds=Check,Property,Unit&filterExpression=Check.AccountType,eq,Vendor" &
               ";GLAccountID,eq," & GLAccountID.ToString &
               ";TransactionDate,bt,(" & StartDate.ToString("yyyy-MM-dd") & "," & EndDate.ToString("yyyy-MM-dd") & ")" &
               If(PropertyID <> -1, ";PropertyID,eq," & PropertyID.ToString, String.Empty) &
               If(VendorID <> -1, ";Check.AccountID,eq," & VendorID.ToString, String.Empty) &
               "&fields=CheckID,CheckDetailID,TransactionDate,GLAccountID,PropertyID,Amount,Comment,Check(ID,AccountID,AccountType,Reference,Amount),Property(ShortName),Unit(Name)"
        Dim RVal = RMapiHelp.GetRentManagerData(Of CheckDetailsModel)(RestURL, APIToken, Path)
        If RVal.ValueList IsNot Nothing Then
            RVal.ReturnDataAsJSON = JsonConvert.SerializeObject(RVal.ValueList)
        Else
            RVal.ReturnDataAsJSON = String.Empty
        End If
        Return RVal
    End Function

    Public Class CheckDetailsModel
        Public Property CheckID As Integer
        Public Property CheckDetailID As Integer
        Public Property TransactionDate As DateTime
        Public Property GLAccountID As Integer
        Public Property PropertyID As Integer
        Public Property Amount As Decimal
        Public Property Comment As String
        Public Property Check As Check
        Public Property [Property] As Properties
        Public Property Unit As Units
    End Class
End Class
