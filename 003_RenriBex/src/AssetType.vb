''' <summary>
''' Represents one asset type record and searches a REST service for asset types. GetAssetTypes
''' builds a filter expression from a GetAssetTypesParms object and sets a fixed field list and
''' empty embeds. It sends these with paging options to the "/AssetTypes/Search" resource through
''' RentManagerAPIHelper.PostRentManagerData and returns that PFDataResponse unchanged.
''' GetAssetTypesParms holds the optional search criteria.
''' </summary>
Public Class AssetType
    Public Property AssetTypeID As Integer
    Public Property Name As String
    Public Property Description As String
    Public Property IsHome As Boolean

    ''' <summary>
    ''' Filter must not be Nothing. A missing or empty AssetTypeID list and an unset IsHome each
    ''' leave that field unfiltered. Setting both gives e.g. "AssetTypeID,in,(1,2);IsHome,eq,True".
    ''' </summary>
    Function GetAssetTypes(RestURL As String, APIToken As String, Filter As GetAssetTypesParms) As PFDataResponse(Of AssetType)

        Dim sFilterAssetTypeID As String = String.Empty
        Dim sFilterIsHome As String = String.Empty

        ' AndAlso short-circuits, so Count is read only when the list exists.
        If Not Filter.AssetTypeID Is Nothing AndAlso Filter.AssetTypeID.Count > 0 Then
            sFilterAssetTypeID = "AssetTypeID,in,(" & String.Join(",", Filter.AssetTypeID.Select(Function(x) x.ToString).ToArray) & ");"
        End If

        If Not IsNothing(Filter.IsHome) Then
            sFilterIsHome = "IsHome,eq," & Filter.IsHome.ToString & ";"
        End If

        ' Each clause ends in ";", so clauses join with no separator. TrimEnd removes the last
        ' ";", and with no criteria the expression stays empty.
        Dim FilterString As String = (sFilterAssetTypeID & sFilterIsHome).TrimEnd(";")

        ' The field list is fixed. Trimming the trailing comma leaves
        ' "AssetTypeID,Name,Description,IsHome".
        Dim sFields As String = ("AssetTypeID,Name,Description,IsHome," & String.Empty).TrimEnd(",")
        Dim sEmbeds As String = ((String.Empty)).TrimEnd(",")

        Dim ModifiedResource As String = "/AssetTypes/Search"

        Dim oPMAPIHelper As New RentManagerAPIHelper
        Dim oGetOptions As New RentManagerAPIHelper.GetOptionsModel With {
            .FilterExpression = FilterString,
            .Embeds = sEmbeds,
            .Fields = sFields,
            .PageSize = -1,
            .PageNumber = -1
            }

        Dim oPFDataResponse As PFDataResponse(Of AssetType)

        oPFDataResponse = oPMAPIHelper.PostRentManagerData(Of AssetType)(RestURL, APIToken, ModifiedResource, oGetOptions)


        Return oPFDataResponse
    End Function

    Public Class GetAssetTypesParms
        Public Property AssetTypeID As List(Of Integer)
        Public Property IsHome As Nullable(Of Boolean)
    End Class

End Class
