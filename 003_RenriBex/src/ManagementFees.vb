' Wraps the remote REST resource /PropertyManagementFeeSetup for one property. A fee setup is
' added or edited by posting a serialized PropertyManagementFee, the setups are listed as a typed
' DataTable, and they can all be deleted. Each method builds its own RentManagerAPIHelper and
' PFDataResponse, so calls share no state. Outcomes pass through PFDataResponse.ProcessRMAPIError,
' and ReturnCode 0 is the only value the code here treats as success.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class ManagementFees

    ''' <summary>
    ''' Posts a new fee setup. PropertyManagementFeeSetupID is not set here, so the JSON body
    ''' carries the Integer default 0 for it, which is what sets this call apart from the edit
    ''' method.
    ''' </summary>
    Public Function AddManagementFeeForProperty(RestURL As String, APIToken As String, PropertyID As Integer, ManagementFeeSetupID As Integer, ActiveStartDate As Date) As PFDataResponse
        Dim RestAPIHelper As New RenriBex.RentManagerAPIHelper()
        Dim Response As New RenriBex.PFDataResponse
        Dim PropertyManagementFee As New PropertyManagementFee()

        PropertyManagementFee.PropertyID = PropertyID
        PropertyManagementFee.ManagementFeeSetupID = ManagementFeeSetupID
        PropertyManagementFee.ActiveStartDate = ActiveStartDate

        Dim Endpoint As String = "/PropertyManagementFeeSetup/"
        ' JsonConvert uses the public property names as JSON keys, so renaming a property of
        ' PropertyManagementFee changes the request body.
        Dim JSONString As String = JsonConvert.SerializeObject(PropertyManagementFee)
        Dim RMAPIResponse As RMAPIResponse = RestAPIHelper.PostRentManagerData(RestURL, APIToken, Endpoint, JSONString)

        Response.ProcessRMAPIError(RMAPIResponse, False)

        Return Response
    End Function

    Public Function GetManagementFeesForProperty(RestURL As String, APIToken As String, PropertyID As Integer) As DataTable
        Dim RestAPIHelper As New RenriBex.RentManagerAPIHelper()
        Dim Response As New RenriBex.PFDataResponse
        Dim DT As New DataTable

        ' PropertyID 42 gives "/PropertyManagementFeeSetup?filters=PropertyID,eq,42", so the query
        ' asks only for that property's setups.
        Dim Endpoint = "/PropertyManagementFeeSetup?filters=PropertyID," & "eq," & PropertyID.ToString
        Dim RMAPIResponse As RMAPIResponse = RestAPIHelper.GetRentManagerData(RestURL, APIToken, Endpoint)
        Response.ProcessRMAPIError(RMAPIResponse, False)

        ' The columns are added before the success check, so on an error or an empty reply the
        ' caller still gets this four-column schema with no rows.
        DT.Columns.Add("PropertyManagementFeeSetupID", Type.GetType("System.Int32"))
        DT.Columns.Add("PropertyID", Type.GetType("System.Int32"))
        DT.Columns.Add("ManagementFeeSetupID", Type.GetType("System.Int32"))
        DT.Columns.Add("ActiveStartDate", Type.GetType("System.DateTime"))

        ' VB's And does not short-circuit, so ReturnData is read even when ReturnCode is nonzero;
        ' rows are filled only when both conditions hold.
        If Response.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse.ReturnData) Then
            Dim retJSON As JArray = JArray.Parse(RMAPIResponse.ReturnData)

            For Each o As JObject In retJSON
                Dim DR As DataRow = DT.NewRow()

                ' Each JSON token is converted to the column's type when assigned, so the reply's
                ' values must fit Int32 and DateTime.
                DR.Item("PropertyManagementFeeSetupID") = o("PropertyManagementFeeSetupID")
                DR.Item("PropertyID") = o("PropertyID")
                DR.Item("ManagementFeeSetupID") = o("ManagementFeeSetupID")
                DR.Item("ActiveStartDate") = o("ActiveStartDate")

                DT.Rows.Add(DR)
            Next
        End If

        Return DT
    End Function
    ''' <summary>
    ''' Sends the same POST as AddManagementFeeForProperty, but with PropertyManagementFeeSetupID
    ''' filled in, so the body carries the existing setup's ID.
    ''' </summary>
    Public Function EditManagementFeeForProperty(RestURL As String, APIToken As String, PropertyManagementFeeSetupID As Integer, PropertyID As Integer, ManagementFeeSetupID As Integer, ActiveStartDate As Date) As PFDataResponse

        Dim RestAPIHelper As New RenriBex.RentManagerAPIHelper()
        Dim Response As New RenriBex.PFDataResponse
        Dim PropertyManagementFee As New PropertyManagementFee()

        PropertyManagementFee.PropertyManagementFeeSetupID = PropertyManagementFeeSetupID
        PropertyManagementFee.PropertyID = PropertyID
        PropertyManagementFee.ManagementFeeSetupID = ManagementFeeSetupID
        PropertyManagementFee.ActiveStartDate = ActiveStartDate


        Dim Endpoint As String = "/PropertyManagementFeeSetup/"
        Dim JSONString As String = JsonConvert.SerializeObject(PropertyManagementFee)
        Dim RMAPIResponse As RMAPIResponse = RestAPIHelper.PostRentManagerData(RestURL, APIToken, Endpoint, JSONString)

        Response.ProcessRMAPIError(RMAPIResponse, False)

        Return Response
    End Function
    ''' <summary>
    ''' Removes every setup of the property one at a time, so the caller passes only the property
    ''' ID.
    ''' </summary>
    Public Function DeleteManagementFeeForProperty(RestURL As String, APIToken As String, PropertyID As Integer) As PFDataResponse

        Dim RestAPIHelper As New RenriBex.RentManagerAPIHelper()
        Dim Response As New RenriBex.PFDataResponse

        ' The setups for the property are listed first; each setup ID is then appended to the path
        ' as the resource key, e.g. 12 gives "/PropertyManagementFeeSetup/12".
        Dim Endpoint = "/PropertyManagementFeeSetup?filters=PropertyID," & "eq," & PropertyID.ToString
        Dim RMAPIResponse As RMAPIResponse = RestAPIHelper.GetRentManagerData(RestURL, APIToken, Endpoint)

        ' If the listing fails, ReturnCode is nonzero, no delete is tried and the listing's
        ' outcome is returned.
        Response.ProcessRMAPIError(RMAPIResponse, False)

        If Response.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse.ReturnData) Then
            For Each o As JObject In JArray.Parse(RMAPIResponse.ReturnData)
                Endpoint = "/PropertyManagementFeeSetup/" & o("PropertyManagementFeeSetupID").ToString
                RMAPIResponse = RestAPIHelper.DeleteRentManagerData(RestURL, APIToken, Endpoint)
                ' Each delete overwrites Response, and the loop stops at the first failure. Setups
                ' deleted before it stay deleted, and the returned ReturnCode reflects that
                ' failure.
                Response.ProcessRMAPIError(RMAPIResponse, False)
                If Response.ReturnCode <> 0 Then Exit For
            Next
        End If

        Return Response
    End Function


    ''' <summary>
    ''' Data holder whose four public properties become the JSON keys of the POST body.
    ''' </summary>
    Public Class PropertyManagementFee

#Region "Class Level Variables"

        Private _PropertyManagementFeeSetupID As Integer
        Private _PropertyID As Integer
        Private _ManagementFeeSetupID As Integer
        ''' <summary>
        ''' Fields that are not set keep their defaults (0, and Date's minimum value), and those
        ''' defaults are serialized as they are.
        ''' </summary>
        Private _ActiveStartDate As Date

#End Region

#Region "Properties"

        Public Property PropertyManagementFeeSetupID As Integer
            Get
                Return _PropertyManagementFeeSetupID
            End Get
            Set(value As Integer)
                _PropertyManagementFeeSetupID = value
            End Set
        End Property

        Public Property PropertyID As Integer
            Get
                Return _PropertyID
            End Get
            Set(value As Integer)
                _PropertyID = value
            End Set
        End Property

        Public Property ManagementFeeSetupID As Integer
            Get
                Return _ManagementFeeSetupID
            End Get
            Set(value As Integer)
                _ManagementFeeSetupID = value
            End Set
        End Property
        Public Property ActiveStartDate As Date
            Get
                Return _ActiveStartDate
            End Get
            Set(value As Date)
                _ActiveStartDate = value
            End Set
        End Property

#End Region

    End Class

End Class
