' Holds an owner prospect lead source as an ID and a description, and lists lead sources from the
' REST API as a DataTable. The shared converter turns a list of these objects into comma-separated
' ID text, which OwnerProspects places inside an "in" filter.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class OwnerProspectLeadSources

#Region "Class Level Variables"

    Private _OwnerProspectLeadSourceID As Integer
    Private _Description As String

#End Region

#Region "Properties"

    Public Property OwnerProspectLeadSourceID As Integer
        Get
            Return _OwnerProspectLeadSourceID
        End Get
        Set(value As Integer)
            _OwnerProspectLeadSourceID = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            _Description = value
        End Set
    End Property

#End Region

#Region "Public Methods"

#Region "Get"

    ''' <summary>
    ''' ActiveOnly chooses the query. True gives
    ''' "/OwnerProspectLeadSources/Search?filterExpression=IsActive,eq,true&amp;fields=Description,OwnerProspectLeadSourceID",
    ''' and False drops the filter and keeps the fields list, which limits the reply to the two
    ''' columns built below.
    ''' </summary>
    Public Function GetOwnerProspectLeadSources(RestURL As String, APIToken As String, Optional ActiveOnly As Boolean = True) As DataTable

        Dim RestAPIHelper As New RenriBex.RentManagerAPIHelper()
        Dim Response As New RenriBex.PFDataResponse
        Dim DT As New DataTable

        Dim Endpoint As String = "/OwnerProspectLeadSources/Search" & If(ActiveOnly, "?filterExpression=IsActive,eq,true&", "?") & "fields=Description,OwnerProspectLeadSourceID"
        Dim RMAPIResponse As RenriBex.RMAPIResponse = RestAPIHelper.GetRentManagerData(RestURL, APIToken, Endpoint)
        Response.ProcessRMAPIError(RMAPIResponse, False)

        ' The schema is built even when the call fails or returns nothing, so callers always get
        ' these two columns.
        DT.Columns.Add("OwnerProspectLeadSourceID", Type.GetType("System.Int32"))
        DT.Columns.Add("Description", Type.GetType("System.String"))

        If Response.ReturnCode = 0 And Not String.IsNullOrEmpty(RMAPIResponse.ReturnData) Then
            Dim retJSON As JArray = JArray.Parse(RMAPIResponse.ReturnData)

            For Each o As JObject In retJSON
                Dim DR As DataRow = DT.NewRow()

                DR.Item("OwnerProspectLeadSourceID") = o("OwnerProspectLeadSourceID")
                DR.Item("Description") = o("Description")

                DT.Rows.Add(DR)
            Next
        End If

        Return DT
    End Function

#End Region

#End Region

#Region "Shared Methods"

    ''' <summary>
    ''' IDs 3 and 7 give "3,7," in the loop and "3,7" after trimming. An empty list returns an empty
    ''' string, and duplicate IDs are kept.
    ''' </summary>
    Public Shared Function ConvertOwnerProspectLeadSourceListToString(OwnerProspectLeadSourceList As List(Of OwnerProspectLeadSources)) As String
        Dim OProspectLeadSourceID As String = String.Empty

        For Each OPLS As OwnerProspectLeadSources In OwnerProspectLeadSourceList
            OProspectLeadSourceID += OPLS.OwnerProspectLeadSourceID.ToString & ","
        Next

        If OProspectLeadSourceID.Length > 0 Then
            OProspectLeadSourceID = OProspectLeadSourceID.TrimEnd(",")
        End If

        Return OProspectLeadSourceID
    End Function

#End Region

End Class
