' Searches generated lease renewals through the API helper's typed POST call and returns them as
' GeneratedLeaseRenewalsModel items. The caller fills a GeneratedLeaseRenewalsFilterParms.
' GetGeneratedLeaseRenewals turns its date range, statuses and property IDs into one
' semicolon-separated filter expression, and turns its four Include flags into matching additions
' to the fields list and the embeds list. These three strings travel in a GetOptionsModel to the
' /GeneratedLeaseRenewals/Search endpoint. Unset criteria are left out, so an empty filter object
' sends no filter expression and asks only for the base scalar fields.
Imports Newtonsoft.Json.Linq

Public Class GeneratedLeaseRenewals
    ''' <summary>
    ''' Result shape for the search. ParentLease and GeneratedLeaseRenewalSignableDocumentPackets
    ''' are requested only when the matching Include flags add their fields and embeds.
    ''' </summary>
    Public Class GeneratedLeaseRenewalsModel
        Public Property GeneratedLeaseRenewalID As Integer
        Public Property GeneratedRenewalStatus As String
        Public Property StatusModifiedDate As Date
        Public Property CompletedDate As Date
        Public Property LeaseSignDate As Date
        Public Property LeaseStartDate As Date
        Public Property LeaseEndDate As Date
        Public Property IsComplete As Boolean
        Public Property ParentLease As Leases
        Public Property GeneratedLeaseRenewalSignableDocumentPackets As List(Of GeneratedLeaseRenewalSignableDocumentPacket)
    End Class

    Public Class GeneratedLeaseRenewalsFlattenedModel
        Public Property GeneratedLeaseRenewalID As Integer
        Public Property GeneratedRenewalStatus As String
        Public Property StatusModifiedDate As Date
        Public Property CompletedDate As Date
        Public Property IsComplete As Boolean
        Public Property ParentLeaseLeaseID As Integer
        Public Property ParentLeaseTenantID As Integer
        Public Property TenantFirstName As String
        Public Property TenantLastName As String
        Public Property ParentLeasePropertyID As Integer
    End Class

    ''' <summary>
    ''' Input for GetGeneratedLeaseRenewals. Null or empty lists and unset (default) dates drop
    ''' their criterion, and each Include flag widens both the fields and the embeds of the request.
    ''' </summary>
    Public Class GeneratedLeaseRenewalsFilterParms
        Public Property PropertyIDs As List(Of Integer)
        Public Property FromCompletedDate As Date
        Public Property ToCompletedDate As Date
        Public Property IncludeParentLease As Boolean
        Public Property IncludeTenant As Boolean
        Public Property IncludeProperty As Boolean
        Public Property IncludeSignableDocumentPacket As Boolean
        Public Property GeneratedRenewalStatus As List(Of String)
    End Class

    Public Function GetGeneratedLeaseRenewals(RestURL As String,
                                              APIToken As String,
                                              Filter As GeneratedLeaseRenewalsFilterParms) As PFDataResponse(Of GeneratedLeaseRenewalsModel)
        Dim PropertyIDFilter As String = String.Empty

        ' For example, PropertyIDs {3, 7} gives "ParentLease.PropertyID,in,(3,7);". A null or
        ' empty list adds nothing.
        If Filter.PropertyIDs IsNot Nothing AndAlso Filter.PropertyIDs.Count > 0 Then
            PropertyIDFilter = "ParentLease.PropertyID,in,(" + String.Join(",", Filter.PropertyIDs.Select(Function(x) x.ToString()).ToArray()) + ");"
        End If

        Dim dateCriteria As String = String.Empty

        ' Comparing a Date with Nothing tests it against the type's default value, so an unset
        ' FromCompletedDate adds no lower bound. When set, the bound is inclusive (ge) and only
        ' the day part is sent.
        If Filter.FromCompletedDate <> Nothing Then
            dateCriteria += "CompletedDate,ge," + Filter.FromCompletedDate.ToString("yyyy-MM-dd") + ";"
        End If

        Dim dateToStatement As String = String.Empty

        If Filter.ToCompletedDate <> Nothing Then
            ' The upper bound is sent as strictly less than the following day, so renewals
            ' completed at any time on the To date itself are included. A To date of the 15th
            ' becomes "CompletedDate,lt," followed by the 16th.
            dateToStatement = "CompletedDate,lt," + Filter.ToCompletedDate.AddDays(1).ToString("yyyy-MM-dd") + ";"
        End If

        Dim generatedRenewalStatuses As String = String.Empty

        If Filter.GeneratedRenewalStatus IsNot Nothing AndAlso Filter.GeneratedRenewalStatus.Count > 0 Then
            ' Statuses are joined exactly as given. For example, {"A","B"} gives
            ' "GeneratedRenewalStatus,in,(A,B);".
            generatedRenewalStatuses = "GeneratedRenewalStatus,in,(" + String.Join(",", Filter.GeneratedRenewalStatus.Select(Function(x) x).ToArray()) + ");"
        End If

        ' Clauses are joined in the order date from, date to, status, then property, and the final
        ' separator is trimmed. With no criteria this is an empty string.
        Dim finalFilterString As String = (dateCriteria + dateToStatement + generatedRenewalStatuses + PropertyIDFilter).TrimEnd(";"c)
        ' The eight scalar fields are always requested. Each Include flag appends a group ending
        ' in a comma, and the single TrimEnd removes whichever comma comes last. Dotted names such
        ' as ParentLease.Tenant.FirstName select fields inside embedded objects.
        Dim allFields As String = "CompletedDate,GeneratedLeaseRenewalID,GeneratedRenewalStatus,IsComplete,StatusModifiedDate,LeaseSignDate,LeaseStartDate,LeaseEndDate," +
                                    (If(Filter.IncludeParentLease, "ParentLease(LeaseID,TenantID,UnitID,PropertyID,PropertyUnit,MoveInDate),", String.Empty) +
                                    If(Filter.IncludeSignableDocumentPacket, "GeneratedLeaseRenewalSignableDocumentPackets.GeneratedLeaseRenewalSignableDocumentPacketID,GeneratedLeaseRenewalSignableDocumentPackets.GeneratedLeaseRenewalID,GeneratedLeaseRenewalSignableDocumentPackets.SignableDocumentPacketID," +
                                                                             "GeneratedLeaseRenewalSignableDocumentPackets.SignableDocumentPacket.SignableDocumentPacketID,GeneratedLeaseRenewalSignableDocumentPackets.SignableDocumentPacket.AccountID,GeneratedLeaseRenewalSignableDocumentPackets.SignableDocumentPacket.AccountType,GeneratedLeaseRenewalSignableDocumentPackets.SignableDocumentPacket.Status," +
                                                                             "GeneratedLeaseRenewalSignableDocumentPackets.SignableDocumentPacket.CompletedDate,GeneratedLeaseRenewalSignableDocumentPackets.SignableDocumentPacket.ExpirationDate,", String.Empty) +
                                    If(Filter.IncludeTenant, "ParentLease.Tenant.FirstName,ParentLease.Tenant.LastName,ParentLease.Tenant.TenantDisplayID,", String.Empty) +
                                    If(Filter.IncludeProperty, "ParentLease.Property.PropertyID, ParentLease.Property.Name,ParentLease.Property.ShortName,", String.Empty)).TrimEnd(","c)

        ' Embeds follow the field groups flag by flag, so each nested object whose fields are
        ' listed above is also named as an embed. The trailing comma is trimmed the same way as
        ' for the fields.
        Dim embeds As String = If(Filter.IncludeParentLease, "ParentLease,", String.Empty) +
                               If(Filter.IncludeSignableDocumentPacket, "GeneratedLeaseRenewalSignableDocumentPackets.SignableDocumentPacket,", String.Empty) +
                               If(Filter.IncludeTenant, "ParentLease.Tenant,", String.Empty) +
                               If(Filter.IncludeProperty, "ParentLease.Property,", String.Empty)
        embeds = embeds.TrimEnd(","c)

        Dim subdomain As String = "/GeneratedLeaseRenewals/Search"

        Dim params As RentManagerAPIHelper.GetOptionsModel = New RentManagerAPIHelper.GetOptionsModel With
                {
                    .Embeds = embeds,
                    .FilterExpression = finalFilterString,
                    .Fields = allFields,
                    .PageNumber = -1,
                    .PageSize = -1
                }

        Dim io As New RentManagerAPIHelper

        ' Filter, fields and embeds go in the POST body through params rather than the URL, and
        ' the results come back typed as GeneratedLeaseRenewalsModel inside a PFDataResponse.
        Return io.PostRentManagerData(Of GeneratedLeaseRenewalsModel)(RestURL, APIToken, subdomain, params)
    End Function
End Class
