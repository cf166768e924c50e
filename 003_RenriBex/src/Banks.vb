''' <summary>
''' Holds one bank record and fetches banks from the /Banks/Search endpoint. GetBanks turns
''' GetBanksParms into a filter string: a BankID in-list clause when BankIDs is non-empty, and an
''' IsActive eq clause when IsActive has a value. The clauses are joined by semicolons with the
''' trailing one trimmed, so IDs {1,5} with IsActive False give 'BankID,in,(1,5);IsActive,eq,False'.
''' The field list names the seven public properties, and no embeds are requested. The options are
''' posted in the request body through a new RentManagerAPIHelper, and the typed PFDataResponse is
''' returned unchanged.
''' </summary>
Public Class Banks

    Public Property BankID As Integer
    Public Property Name As String
    Public Property Description As String
    Public Property IsActive As Boolean
    Public Property Reference As String
    Public Property SortOrder As Integer
    Public Property ParentBankAccountID As Integer

    Function GetBanks(RestURL As String, APIToken As String, Parms As GetBanksParms) As PFDataResponse(Of Banks)

        Dim sFilterBankID As String = String.Empty
        Dim sFilterIsActive As String = String.Empty

        If Not Parms.BankIDs Is Nothing AndAlso Parms.BankIDs.Count > 0 Then
            sFilterBankID = "BankID,in,(" & String.Join(",", Parms.BankIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If

        If Not IsNothing(Parms.IsActive) Then
            sFilterIsActive = "IsActive,eq," & Parms.IsActive.ToString & ";"
        End If

        Dim FilterString As String = (sFilterBankID & sFilterIsActive).TrimEnd(";")

        Dim sFields As String = ("BankID,Name,Description,IsActive,Reference,SortOrder,ParentBankAccountID," & String.Empty).TrimEnd(",")
        Dim sEmbeds As String = ((String.Empty)).TrimEnd(",")

        Dim ModifiedResource As String = "/Banks/Search"

        Dim oPMAPIHelper As New RentManagerAPIHelper
        Dim oGetOptions As New RentManagerAPIHelper.GetOptionsModel With {
            .FilterExpression = FilterString,
            .Embeds = sEmbeds,
            .Fields = sFields,
            .PageSize = -1,
            .PageNumber = -1
            }

        Dim oPFDataResponse As PFDataResponse(Of Banks)

        oPFDataResponse = oPMAPIHelper.PostRentManagerData(Of RenriBex.Banks)(RestURL, APIToken, ModifiedResource, oGetOptions)


        Return oPFDataResponse
    End Function

    Public Class GetBanksParms
        Public Property BankIDs As List(Of Integer)
        Public Property IsActive As Nullable(Of Boolean)
    End Class

End Class
