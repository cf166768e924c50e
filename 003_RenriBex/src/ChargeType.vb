' Reads charge types from the Rent Manager REST API and reshapes the results into DataTables or a
' raw response for callers. Each public method builds its own relative URL with a fields list and
' sends it through a new RentManagerAPIHelper, along with the caller's base URL and token. Most
' methods pass the raw response to a PFDataResponse, while GetChargeTypes receives a typed list
' instead. GetChargeTypeDefaultValue is built on GetChargeType. The methods share no state, so
' they can be called in any order.
Imports Newtonsoft.Json.Linq

Public Class ChargeType

    Public Property ChargeTypeID As Integer
    Public Property Name As String
    Public Property DefaultAmount As Decimal
    Public Property Description As String
    Public Property GLAccountID As Integer
    Public Property IsActive As Boolean

#Region "Rent Manager API functions"

    ''' <summary>
    ''' Returns a table with the six charge type columns. It holds one row when the call succeeds
    ''' with a non-empty body and zero rows otherwise, so callers must check Rows.Count rather than
    ''' test for Nothing.
    ''' </summary>
    Public Function GetChargeType(RestURL As String, APIToken As String, ChargeTypeID As Integer) As DataTable
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim PFResp As New PFDataResponse

        ' Set the URL for the charge type
        Dim URL As String = "/ChargeTypes/" & ChargeTypeID.ToString & "?fields=ChargeTypeID,DefaultAmount,Name,Description,GLAccountID,IsActive"
        Dim RMAPIResp As RMAPIResponse = RMAPIHelper.GetRentManagerData(RestURL, APIToken, URL)
        ' The success check below reads PFResp.ReturnCode after this call, so this step must come
        ' before it.
        PFResp.ProcessRMAPIError(RMAPIResp, False)

        Dim dtChargeType As New DataTable
        dtChargeType.Columns.Add("ChargeTypeID", Type.GetType("System.Int32"))
        dtChargeType.Columns.Add("Name", Type.GetType("System.String"))
        dtChargeType.Columns.Add("DefaultAmount", Type.GetType("System.Decimal"))
        dtChargeType.Columns.Add("Description", Type.GetType("System.String"))
        dtChargeType.Columns.Add("GLAccountID", Type.GetType("System.Int32"))
        dtChargeType.Columns.Add("IsActive", Type.GetType("System.Boolean"))

        ' Verify the return information
        If PFResp.ReturnCode = RenriBex.PFReturnCode.Success And Not String.IsNullOrEmpty(RMAPIResp.ReturnData) Then
            ' Charge type data returned.  Load it into a data row
            Dim jsnChargeType = JObject.Parse(RMAPIResp.ReturnData)
            ' Each column is filled from the JSON property of the same name, which is why the
            ' fields list in the URL names exactly these six.
            Dim drNew As DataRow
            drNew = dtChargeType.NewRow
            drNew.Item("ChargeTypeID") = jsnChargeType.Item("ChargeTypeID")
            drNew.Item("Name") = jsnChargeType.Item("Name")
            drNew.Item("DefaultAmount") = jsnChargeType.Item("DefaultAmount")
            drNew.Item("Description") = jsnChargeType.Item("Description")
            drNew.Item("GLAccountID") = jsnChargeType.Item("GLAccountID")
            drNew.Item("IsActive") = jsnChargeType.Item("IsActive")
            dtChargeType.Rows.Add(drNew)
        End If

        Return dtChargeType
    End Function

    ''' <summary>
    ''' Lists charge types as a three-column table. With ActiveOnly left at its default of True the
    ''' request adds an IsActive filter, and passing False leaves the filter off.
    ''' </summary>
    Public Function GetChargeTypes(RestURL As String, APIToken As String, Optional ActiveOnly As Boolean = True) As DataTable
        Dim RMAPIHelper As New RentManagerAPIHelper

        ' Setup the API parameters
        '   Fields:
        '       ChargeTypeID
        '       DefaultAmount
        '       Name
        ' Setup the API filters
        Dim URL As String = "/ChargeTypes?fields=ChargeTypeID,DefaultAmount,Name"
        ' With ActiveOnly True the URL becomes
        ' /ChargeTypes?fields=ChargeTypeID,DefaultAmount,Name&filters=IsActive,eq,true.
        If ActiveOnly Then
            URL = URL & "&filters=IsActive,eq,true"
        End If
        Dim ChargeTypes As New PFDataResponse(Of ChargeTypeForGetChargeTypes)
        ' The object created on the line above is replaced by this typed response, whose ValueList
        ' holds the deserialized ChargeTypeForGetChargeTypes items.
        ChargeTypes = RMAPIHelper.GetRentManagerData(Of ChargeTypeForGetChargeTypes)(RestURL, APIToken, URL)
        Dim dtChargeTypes As New DataTable
        dtChargeTypes.Columns.Add("ChargeTypeID", Type.GetType("System.Int32"))
        dtChargeTypes.Columns.Add("Name", Type.GetType("System.String"))
        dtChargeTypes.Columns.Add("DefaultAmount", Type.GetType("System.Decimal"))
        ' When ValueList is Nothing, the table is returned with its columns but no rows.
        If Not ChargeTypes.ValueList Is Nothing Then
            Dim drNew As DataRow
            For Each chargeType As ChargeTypeForGetChargeTypes In ChargeTypes.ValueList
                drNew = dtChargeTypes.NewRow
                drNew.Item("ChargeTypeID") = chargeType.ChargeTypeID
                drNew.Item("Name") = chargeType.Name
                drNew.Item("DefaultAmount") = chargeType.DefaultAmount
                dtChargeTypes.Rows.Add(drNew)
            Next
        End If
        Return dtChargeTypes
    End Function

    ''' <summary>
    ''' Reads DefaultAmount from the first row built by GetChargeType, so it depends on that call
    ''' finding the charge type. It makes one API request each time it is called.
    ''' </summary>
    Public Function GetChargeTypeDefaultValue(RestURL As String, APIToken As String, ChargeTypeID As Integer) As Decimal
        ' Get the rent charge type and default amount
        Return GetChargeType(RestURL, APIToken, ChargeTypeID)(0).Item("DefaultAmount")
    End Function

    ''' <summary>
    ''' Unlike the other methods, hands back the PFDataResponse itself rather than a DataTable, and
    ''' does no parsing of the property's rent charge type list here.
    ''' </summary>
    Public Function GetRentChargeTypesForProperty(RestURL As String, APIToken As String, PropertyID As Integer) As PFDataResponse
        Dim RMAPIHelper As New RentManagerAPIHelper
        Dim PFResp As New PFDataResponse

        ' Get Rent Charge types
        Dim URL As String = "/Properties/" & PropertyID.ToString & "/PropertyRentChargeTypes?fields=ChargeTypeID,PropertyID,PropertyRentChargeTypeID"
        Dim RMAPIResp As RMAPIResponse = RMAPIHelper.GetRentManagerData(RestURL, APIToken, URL)
        PFResp.ProcessRMAPIError(RMAPIResp, False)

        ' Return Data

        Return PFResp
    End Function

#End Region

#Region "Supporting Classes"

    ' Allows for limiting the return data on a get
    Private Class ChargeTypeForGetChargeTypes
        ''' <summary>
        ''' Holds only the three fields that GetChargeTypes requests, so the typed deserialization
        ''' has a target for each one.
        ''' </summary>
        Public Property ChargeTypeID As Integer
        Public Property Name As String
        Public Property DefaultAmount As Decimal
    End Class

#End Region

End Class
