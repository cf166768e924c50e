' Fetches Click2Mail tracking data for one job and flattens it into a DataTable. Each method
' builds the request path from the job ID and query options and asks Click2MailAPIHelper for the
' raw response. It then passes that response through PFDataResponse.ProcessC2MAPIError. Only when
' ReturnCode is 0 and XML text is present does it deserialize that XML into a job and copy each
' mailPiece in its tracking collection into a row. The synchronous and asynchronous methods take
' the same steps and differ only in awaiting the HTTP call.
Imports RenriBex.Click2MailAPI

Namespace C2MJob
Public Class tracking
    ''' <summary>
    ''' Default value sent as trackingType in the query string.
    ''' </summary>
    Public Const TrackingTypeIMPB As String = "IMPB"

    ''' <summary>
    ''' Returns a table with the fixed string columns barCode, address, status, dateTime and
    ''' statusLocation. On a nonzero ReturnCode, empty XML or a missing tracking list, the table
    ''' keeps those columns but has no rows.
    ''' </summary>
    Public Function GetTrackingForJob(ByVal RestURL As String, ByVal AuthInfo As String, ByVal JobID As Integer, Optional ByVal TrackingType As String = TrackingTypeIMPB, Optional ByVal TrackingDetail As Boolean = False) As DataTable

        Dim thisData As New PFDataResponse
        Dim RawData As RMAPIResponse
        ' Boolean.ToString gives "True" or "False", lowered here. With the defaults, Parms is
        ' "?trackingType=IMPB&trackingDetail=false", so job 42 requests
        ' "/jobs/42/tracking?trackingType=IMPB&trackingDetail=false".
        Dim Parms As String = "?trackingType=" & TrackingType & "&trackingDetail=" & TrackingDetail.ToString.ToLower
        Dim myC2MAPI As New Click2MailAPIHelper

        RawData = myC2MAPI.GetClick2MailData(RestURL, AuthInfo, "/jobs/" & JobID.ToString & "/tracking" & Parms)
        ' ReturnCode and ReturnDataAsXML are read from thisData after this call, so the call has
        ' to come before the check below.
        thisData.ProcessC2MAPIError(RawData)

        Dim retData As New DataTable
        With retData.Columns
            .Add("barCode", Type.GetType("System.String"))
            .Add("address", Type.GetType("System.String"))
            .Add("status", Type.GetType("System.String"))
            .Add("dateTime", Type.GetType("System.String"))
            .Add("statusLocation", Type.GetType("System.String"))
        End With

        If thisData.ReturnCode = 0 And Not String.IsNullOrEmpty(thisData.ReturnDataAsXML) Then
            Dim myXMLHelper As New XMLHelper
            Dim job As New job
            Dim StringHelper As New StringHelper

            job = myXMLHelper.Deserialize(Of job)(thisData.ReturnDataAsXML)

            Dim thisTracking As mailPiece

            If Not IsNothing(job.tracking) Then
                ' Adds one row per mailPiece, in the order the deserialized collection yields
                ' them.
                For Each thisTracking In job.tracking
                    Dim newRow As DataRow = retData.NewRow
                    If Not IsNothing(job.tracking) Then
                        newRow("barCode") = thisTracking.barCode
                        newRow("address") = thisTracking.address
                        newRow("status") = thisTracking.status
                        newRow("dateTime") = thisTracking.dateTime
                        newRow("statusLocation") = thisTracking.statusLocation

                    End If
                    retData.Rows.Add(newRow)
                Next
            End If
        End If

        Return retData

    End Function

    ''' <summary>
    ''' Async twin of GetTrackingForJob: same request path, success check and row mapping, with only
    ''' the fetch awaited.
    ''' </summary>
    Public Async Function GetTrackingForJobAsync(ByVal RestURL As String, ByVal AuthInfo As String, ByVal JobID As Integer, Optional ByVal TrackingType As String = TrackingTypeIMPB, Optional ByVal TrackingDetail As Boolean = False) As Task(Of DataTable)

        Dim thisData As New PFDataResponse
        Dim RawData As RMAPIResponse
        Dim Parms As String = "?trackingType=" & TrackingType & "&trackingDetail=" & TrackingDetail.ToString.ToLower
        Dim myC2MAPI As New Click2MailAPIHelper

        RawData = Await myC2MAPI.GetClick2MailDataAsync(RestURL, AuthInfo, "/jobs/" & JobID.ToString & "/tracking" & Parms)
        thisData.ProcessC2MAPIError(RawData)

        Dim retData As New DataTable
        With retData.Columns
            .Add("barCode", Type.GetType("System.String"))
            .Add("address", Type.GetType("System.String"))
            .Add("status", Type.GetType("System.String"))
            .Add("dateTime", Type.GetType("System.String"))
            .Add("statusLocation", Type.GetType("System.String"))
        End With

        If thisData.ReturnCode = 0 And Not String.IsNullOrEmpty(thisData.ReturnDataAsXML) Then
            Dim myXMLHelper As New XMLHelper
            Dim job As New job
            Dim StringHelper As New StringHelper

            job = myXMLHelper.Deserialize(Of job)(thisData.ReturnDataAsXML)

            Dim thisTracking As mailPiece

            If Not IsNothing(job.tracking) Then
                For Each thisTracking In job.tracking
                    Dim newRow As DataRow = retData.NewRow
                    If Not IsNothing(job.tracking) Then
                        newRow("barCode") = thisTracking.barCode
                        newRow("address") = thisTracking.address
                        newRow("status") = thisTracking.status
                        newRow("dateTime") = thisTracking.dateTime
                        newRow("statusLocation") = thisTracking.statusLocation

                    End If
                    retData.Rows.Add(newRow)
                Next
            End If
        End If

        Return retData

    End Function

End Class

End Namespace
