' Wraps the remote REST API's asset endpoints around an Asset record. Create serializes the
' instance itself and posts it. GetAssets and GetUserDefinedValues turn a parameter object into
' filter, fields and embeds strings, and SetUserDefinedValues posts a list of values. Every method
' builds its own RentManagerAPIHelper and takes the base URL and token from the caller, so no
' connection state lives on the instance. Filters share one syntax, field,operator,(values),
' joined by semicolons, and an empty filter is left out of the request.
Imports Newtonsoft.Json
Imports System.Runtime.Versioning

<SupportedOSPlatform("windows10.0")> _
Public Class Asset
    Public Property AssetID As Integer
    Public Property AssetTypeID As Integer
    Public Property AssetTag As String
    Public Property ModelNumber As String
    Public Property SerialNumber As String
    Public Property PurchaseDate As Date
    Public Property ServiceStartDate As Date
    Public Property ServiceEndDate As Date
    Public Property FinancialPropertyID As Integer
    Public Property IsTrackingFinancials As Boolean
    Public Property IsAllowLeasing As Boolean
    Public Property IsActive As Boolean

    ''' <summary>
    ''' GetAssets requests this only when one of its two location-history flags is set.
    ''' </summary>
    Public Property CurrentAssetLocationHistory As AssetLocationHistory

    Public Class AssetLocationHistory
        Public Property AssetLocationHistoryID As Integer
        Public Property AssetID As Integer
        Public Property PropertyID As Integer
        Public Property UnitID As Integer

        ''' <summary>
        ''' Carries only the property's short name, and only when GetAssets sets
        ''' IncludeCurrentAssetLocationHistoryProperty.
        ''' </summary>
        Public Property [Property] As Properties

    End Class

    Function Create(RestURL As String, APIToken As String, Optional ByPassUniqueAssetNameCheck As Boolean = False) As PFDataResponse

        Dim oPMAPIHelper As New RentManagerAPIHelper
        Dim oPFDataResponse As New PFDataResponse

        ' The flag is appended through Boolean.ToString, so the query ends in ",True" or ",False".
        Dim ModifiedResource As String = "/Assets/" & "?SaveOptions=ByPassUniqueAssetNameCheck," & ByPassUniqueAssetNameCheck.ToString

        ' The whole instance is serialized, including AssetID and the nested location history, so
        ' callers must fill the properties before calling.
        Dim stringData As String = JsonConvert.SerializeObject(Me)

        Dim oRMAPIResponse As RMAPIResponse

        oRMAPIResponse = oPMAPIHelper.PostRentManagerData(RestURL, APIToken, ModifiedResource, stringData)

        ' The raw API result is handed to ProcessRMAPIError on the new response object, and that
        ' object is what the caller receives.
        oPFDataResponse.ProcessRMAPIError(oRMAPIResponse, False)


        Return oPFDataResponse

    End Function

    Function GetUserDefinedValues(RestURL As String, APIToken As String, Filter As UserDefinedFields.GetUserDefinedValueParms) As PFDataResponse(Of UserDefinedFields.UserDefinedValue)
        Dim oPMAPIHelper As New RentManagerAPIHelper
        Dim ModifiedResource As String = String.Empty
        Dim FilterAssetIDString As String = String.Empty
        Dim FilterUserFieldIDString As String = String.Empty

        ' Each list adds a clause only when it is present and non-empty. Assets are matched
        ' through the nested Asset.AssetID path here, not the top-level AssetID used by GetAssets.
        If Not Filter.AssetIDs Is Nothing AndAlso Filter.AssetIDs.Count > 0 Then
            FilterAssetIDString = "Asset.AssetID,in,(" & String.Join(",", Filter.AssetIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If

        If Not Filter.UserDefinedFieldIDs Is Nothing AndAlso Filter.UserDefinedFieldIDs.Count > 0 Then
            FilterUserFieldIDString = "UserDefinedFieldID,in,(" & String.Join(",", Filter.UserDefinedFieldIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If


        ' Each clause ends in ';', so the trailing separator is trimmed. For example, AssetIDs
        ' {4,9} and field IDs {2} give 'Asset.AssetID,in,(4,9);UserDefinedFieldID,in,(2)'.
        Dim FilterString As String = (FilterAssetIDString & FilterUserFieldIDString).TrimEnd(";")

        ' A trailing comma is present whether or not the Asset sub-selection is added, so TrimEnd
        ' always strips it.
        Dim sFields As String = ("UserDefinedValueID,UserDefinedFieldID,ParentID,Name,Value," & If(Filter.IncludeAssetInfo, "Asset(AssetID,AssetTag,ModelNumber,SerialNumber,IsActive,AssetTypeID),", String.Empty)).TrimEnd(",")
        Dim sEmbeds As String = ((If(Filter.IncludePropertyInfo, "Property,", String.Empty))).TrimEnd(",")

        ' Unlike GetAssets, this sends the options as a GET query string. The filters and embeds
        ' parameters are appended only when non-empty.
        ModifiedResource = "/Assets/UserDefinedValues" & "?fields=" & sFields & If(FilterString.Length > 0, "&filters=" & FilterString, String.Empty) & If(sEmbeds.Length > 0, "&embeds=" & sEmbeds, String.Empty)
        Return oPMAPIHelper.GetRentManagerData(Of RenriBex.UserDefinedFields.UserDefinedValue)(RestURL, APIToken, ModifiedResource)


    End Function


    Function GetAssets(RestURL As String, APIToken As String, Filter As GetAssetParms) As PFDataResponse(Of Asset)
        Dim FilterAssetIDString As String = String.Empty
        Dim FilterAssetTypeIDString As String = String.Empty
        Dim FilterActiveString As String = String.Empty

        If Not Filter.AssetIDs Is Nothing AndAlso Filter.AssetIDs.Count > 0 Then
            FilterAssetIDString = "AssetID,in,(" & String.Join(",", Filter.AssetIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If

        If Not Filter.AssetTypeIDs Is Nothing AndAlso Filter.AssetTypeIDs.Count > 0 Then
            FilterAssetTypeIDString = "AssetTypeID,in,(" & String.Join(",", Filter.AssetTypeIDs.Select(Function(x) x.ToString).ToArray) & ");"
        End If

        ' IsNothing on the nullable is true only when no value was set, and in that case the
        ' IsActive clause is omitted.
        If Not IsNothing(Filter.IsActive) Then
            FilterActiveString = "IsActive,eq," & Filter.IsActive.ToString & ";"
        End If

        Dim FilterString As String = (FilterAssetIDString & FilterAssetTypeIDString & FilterActiveString).TrimEnd(";")

        ' The two flags act as exclusive choices. When the Property flag is set it wins regardless
        ' of the other flag, so CurrentAssetLocationHistory is never listed twice, and that
        ' variant also selects Property.Shortname.
        Dim sFields As String = ("AssetID,AssetTypeID,AssetTag,ModelNumber,SerialNumber," & If(Filter.IncludeCurrentAssetLocationHistory And Not Filter.IncludeCurrentAssetLocationHistoryProperty, "CurrentAssetLocationHistory(AssetLocationHistoryID,AssetID,PropertyID,UnitID),", String.Empty) & If(Filter.IncludeCurrentAssetLocationHistoryProperty, "CurrentAssetLocationHistory(AssetLocationHistoryID,AssetID,PropertyID,UnitID,Property.Shortname),", String.Empty)).TrimEnd(",")
        ' Embeds mirror the field choice above, so the embedded path always matches the selected
        ' sub-fields.
        Dim sEmbeds As String = ((If(Filter.IncludeCurrentAssetLocationHistory And Not Filter.IncludeCurrentAssetLocationHistoryProperty, "CurrentAssetLocationHistory,", String.Empty) & If(Filter.IncludeCurrentAssetLocationHistoryProperty, "CurrentAssetLocationHistory.Property,", String.Empty))).TrimEnd(",")

        Dim ModifiedResource As String = "/Assets/Search"

        ' Filter, fields and embeds travel in the POST body here instead of the query string.
        Dim oGetOptions As New RentManagerAPIHelper.GetOptionsModel With {
                .FilterExpression = FilterString,
                .Embeds = sEmbeds,
                .Fields = sFields,
                .PageSize = -1,
                .PageNumber = -1
            }

        Dim oPMAPIHelper As New RentManagerAPIHelper
        Dim oPFDataResponse As PFDataResponse(Of Asset)

        oPFDataResponse = oPMAPIHelper.PostRentManagerData(Of Asset)(RestURL, APIToken, ModifiedResource, oGetOptions)

        Return oPFDataResponse
    End Function


    Public Class GetAssetParms
        Public Property AssetIDs As List(Of Integer)
        Public Property AssetTypeIDs As List(Of Integer)
        Public Property IncludeCurrentAssetLocationHistory As Boolean
        Public Property IncludeCurrentAssetLocationHistoryProperty As Boolean
        ''' <summary>
        ''' Nothing means no IsActive filter; True or False filters on that value.
        ''' </summary>
        Public Property IsActive As Nullable(Of Boolean)
    End Class

    Function SetUserDefinedValues(RestURL As String, APIToken As String, UDVs As List(Of UserDefinedFields.UserDefinedValue)) As PFDataResponse


        Dim oPMAPIHelper As New RentManagerAPIHelper
        Dim oPFDataResponse As New PFDataResponse

        Dim ModifiedResource As String = "/Assets/UserDefinedValues"

        ' The list is serialized as one JSON array and posted in a single request.
        Dim stringData As String = JsonConvert.SerializeObject(UDVs)

        Dim oRMAPIResponse As RMAPIResponse

        oRMAPIResponse = oPMAPIHelper.PostRentManagerData(RestURL, APIToken, ModifiedResource, stringData)

        oPFDataResponse.ProcessRMAPIError(oRMAPIResponse, False)


        Return oPFDataResponse

    End Function


End Class
