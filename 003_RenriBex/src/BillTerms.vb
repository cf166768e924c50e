' Reads payment terms from the Rent Manager API into DataTables and derives a due date from a
' term. GetBillTerms fetches the list of terms, by default only active ones, and GetBillTerm
' fetches one by id; both build the same six-column table and fill it only when ProcessRMAPIError
' leaves a zero ReturnCode and the reply has data. GetDueDateForTerm calls GetBillTerm and applies
' the first rule the term sets: a day of the following month, a number of days, or a number of
' months.
Imports Newtonsoft.Json.Linq

Public Class BillTerms
#Region "API"
    ''' <summary>
    ''' Get all of the records for the subject entity from the Rent Manager API http method GET
    ''' </summary>
    ''' <returns>Datatable with values </returns>
    ''' <remarks>Only active payment terms are returned unless ActiveOnly is False</remarks>
    Public Function GetBillTerms(
       RestURL As String, APIToken As String,
       Optional ActiveOnly As Boolean = True
        ) As DataTable
        Dim TermsAPI As New RentManagerAPIHelper
        Dim CE As New PFDataResponse
        Dim APIResponse As RMAPIResponse
        Dim Endpoint As String
        Dim BillTermsDT As DataTable

        BillTermsDT = New DataTable
        ' With ActiveOnly true the request adds the IsActive filter; with false no filter is sent,
        ' so inactive terms come back too.
        Endpoint = "/Terms?fields=IsActive,MonthDay,Name,NetDays,NetMonths,TermID" &
            If(ActiveOnly, "&filters=IsActive,eq,True", String.Empty)
        APIResponse = TermsAPI.GetRentManagerData(RestURL, APIToken, Endpoint)

        CE.ProcessRMAPIError(APIResponse, False)
        ' Columns are added whatever the API outcome, so a failed or empty call still returns a
        ' table with this schema and no rows.
        BillTermsDT.Columns.Add("TermID", Type.GetType("System.Int32"))
        BillTermsDT.Columns.Add("Name", Type.GetType("System.String"))
        BillTermsDT.Columns.Add("MonthDay", Type.GetType("System.Int32"))
        BillTermsDT.Columns.Add("NetDays", Type.GetType("System.Int32"))
        BillTermsDT.Columns.Add("NetMonths", Type.GetType("System.Int32"))
        BillTermsDT.Columns.Add("IsActive", Type.GetType("System.Boolean"))
        If CE.ReturnCode = 0 And Not (String.IsNullOrEmpty(APIResponse.ReturnData)) Then
            ' The list endpoint replies with a JSON array; each element becomes one row, its
            ' values converted to the column types.
            Dim JSONResponse = JArray.Parse(APIResponse.ReturnData)
            For Each JObj As JObject In JSONResponse
                Dim NewRow As DataRow

                NewRow = BillTermsDT.NewRow
                NewRow("TermID") = JObj("TermID")
                NewRow("Name") = JObj("Name")
                NewRow("MonthDay") = JObj("MonthDay")
                NewRow("NetDays") = JObj("NetDays")
                NewRow("NetMonths") = JObj("NetMonths")
                NewRow("IsActive") = JObj("IsActive")
                BillTermsDT.Rows.Add(NewRow)
            Next
        End If
        Return BillTermsDT
    End Function
    ''' <summary>
    ''' Get a single record for the subject entity from the Rent Manager API http method GET
    ''' </summary>
    ''' <returns>Datatable with values </returns>
    Public Function GetBillTerm(
       RestURL As String, APIToken As String,
       TermID As Integer
        ) As DataTable
        Dim TermsAPI As New RentManagerAPIHelper
        Dim CE As New PFDataResponse
        Dim APIResponse As RMAPIResponse
        Dim Endpoint As String
        Dim BillTermDT As DataTable

        BillTermDT = New DataTable
        Endpoint = "/Terms/" & TermID.ToString & "?fields=IsActive,MonthDay,Name,NetDays,NetMonths,TermID"
        APIResponse = TermsAPI.GetRentManagerData(RestURL, APIToken, Endpoint)

        CE.ProcessRMAPIError(APIResponse, False)
        BillTermDT.Columns.Add("TermID", Type.GetType("System.Int32"))
        BillTermDT.Columns.Add("Name", Type.GetType("System.String"))
        BillTermDT.Columns.Add("MonthDay", Type.GetType("System.Int32"))
        BillTermDT.Columns.Add("NetDays", Type.GetType("System.Int32"))
        BillTermDT.Columns.Add("NetMonths", Type.GetType("System.Int32"))
        BillTermDT.Columns.Add("IsActive", Type.GetType("System.Boolean"))
        If CE.ReturnCode = 0 And Not (String.IsNullOrEmpty(APIResponse.ReturnData)) Then
            ' The single-record endpoint replies with one object, so this table holds at most one
            ' row.
            Dim JSONResponse = JObject.Parse(APIResponse.ReturnData)
            Dim NewRow As DataRow

            NewRow = BillTermDT.NewRow
            NewRow("TermID") = JSONResponse("TermID")
            NewRow("Name") = JSONResponse("Name")
            NewRow("MonthDay") = JSONResponse("MonthDay")
            NewRow("NetDays") = JSONResponse("NetDays")
            NewRow("NetMonths") = JSONResponse("NetMonths")
            NewRow("IsActive") = JSONResponse("IsActive")
            BillTermDT.Rows.Add(NewRow)
        End If
        Return BillTermDT
    End Function
    Public Function GetDueDateForTerm(
        RestURL As String, APIToken As String,
        InitialDate As Date, TermID As Integer
        ) As Date
        Dim TermDT As DataTable
        Dim DueDate As Date

        ' An API failure gives an empty table here, which falls through to returning InitialDate
        ' unchanged.
        TermDT = GetBillTerm(RestURL, APIToken, TermID)
        If (TermDT.Rows.Count > 0) Then
            ' MonthDay takes precedence over NetDays, which takes precedence over NetMonths. The
            ' due day always falls in the month after InitialDate, with December rolling over to
            ' January of the next year.
            If (TermDT(0)("MonthDay") > 0) Then
                Dim YearToUse As Integer
                Dim MonthToUse As Integer

                If InitialDate.Month = 12 Then
                    YearToUse = InitialDate.Year + 1
                    MonthToUse = 1
                Else
                    YearToUse = InitialDate.Year
                    MonthToUse = InitialDate.Month + 1
                End If
                Dim DayToUse As Integer = CInt(TermDT(0)("MonthDay"))
                ' Clamps to the month's length: MonthDay 31 with an initial date in January gives
                ' the last day of February, 28 or 29.
                DayToUse = Math.Min(DayToUse, Date.DaysInMonth(YearToUse, MonthToUse))
                DueDate = New Date(YearToUse, MonthToUse, DayToUse)
            ElseIf (TermDT(0)("NetDays") > 0) Then
                ' NetDays 30 gives the date 30 days after InitialDate, crossing month and year
                ' ends as needed.
                DueDate = InitialDate.AddDays(CDbl(TermDT(0)("NetDays")))
            Else
                ' Reached when MonthDay and NetDays are both zero or less; a NetMonths of zero
                ' returns InitialDate itself.
                DueDate = InitialDate.AddMonths(CInt(TermDT(0)("NetMonths")))
            End If
        Else
            DueDate = InitialDate
        End If
        Return DueDate
    End Function
#End Region

End Class
