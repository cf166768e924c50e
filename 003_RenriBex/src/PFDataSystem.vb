' Reads and maintains configuration constants held per client and per client location in a SQL
' database, together with system-wide constants and a single-row control table. It also pulls
' system preferences, enumeration metadata and user-defined fields from a remote REST API and
' offers small date, text and reflection helpers. Each database operation comes as a public pair
' that takes either a connection string or bridge parameters. Both members of a pair forward to
' one private worker, which passes the unused argument to DataProvider as Nothing. API calls go
' through RentManagerAPIHelper, and ProcessRMAPIError folds each outcome into a PFDataResponse
' whose ReturnCode decides whether result rows are built.
Imports Newtonsoft.Json.Linq
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json

''' <summary>
''' Holds no state besides the two payload properties, and every method creates its own helpers, so
''' calls on one instance are independent of each other.
''' </summary>
Public Class PFDataSystem
    ''' <summary>
    ''' The recipient strings are handed unparsed to the email's To, CC and BCC fields.
    ''' </summary>
    Public Class EmailDriveSummaryParms
        Public Property ToRecipients As String
        Public Property CcRecipients As String
        Public Property BccRecipients As String
    End Class

    ''' <summary>
    ''' Optional filters for GetConstantValues, where a list that is Nothing or empty applies no
    ''' filter on its column.
    ''' </summary>
    Public Class GetConstantValueParms
        Public Property ClientIDs As List(Of Integer)
        Public Property LocationIDs As List(Of Integer)
        Public Property ConstantCodes As List(Of String)
    End Class

    ''' <summary>
    ''' The ControlID of the row that SetControlInteger updates.
    ''' </summary>
    Private Const OnlyControlID As Integer = 1
    ''' <summary>
    ''' Joins the month, day and year parts into the month-first string that GetFirstDateOfPayPeriod
    ''' parses.
    ''' </summary>
    Private Const DateSeparator As String = "/"

    ''' <summary>
    ''' Together with Value, these are the only public instance properties, so they form the whole
    ''' JSON body that UpdateUserDefinedField posts. Adding another public instance property here
    ''' would also add it to that body.
    ''' </summary>
    Public Property UserDefinedFieldID As Integer
    Public Property Value As String

    ''' <summary>
    ''' Doubles each single quote so the text can sit inside a '...' SQL literal, so "it's" becomes
    ''' "it''s". Nothing comes back as Nothing, and VB's &amp; operator joins that as an empty
    ''' string, so such a value is written as ''.
    ''' </summary>
    Private Shared Function SqlQuote(Text As String) As String
        If Text Is Nothing Then
            Return Nothing
        End If
        Return Text.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns preference name/value pairs from the API as a two-column table. PreferenceList must
    ''' not be Nothing, because its Length is read.
    ''' </summary>
    Public Function GetRentManagerSystemPreferences(RestURL As String, APIToken As String, Optional PreferenceList As String = "") As DataTable
        Dim APIHelper As New RentManagerAPIHelper
        Dim FuncResp As New PFDataResponse
        Dim RequestString As String
        Dim RMResponse As RMAPIResponse
        Dim PFData As New DataTable
        Dim JArr As JArray
        Dim NewRow As DataRow
        Dim JObj As JObject

        ' The default empty list requests every preference. A non-empty list is inserted verbatim,
        ' so "A,B" gives ?filters=Name,in,(A,B).
        RequestString = "/SystemPreferences" & If(PreferenceList.Length > 0, "?filters=Name,in,(" & PreferenceList & ")", String.Empty)
        RMResponse = APIHelper.GetRentManagerData(RestURL, APIToken, RequestString)
        FuncResp.ProcessRMAPIError(RMResponse, False)
        ' On a non-zero ReturnCode the method still returns a table, but one with no columns and
        ' no rows, so indexing a column on it throws.
        If FuncResp.ReturnCode = 0 Then
            PFData.Columns.Add("Preference", Type.GetType("System.String"))
            PFData.Columns.Add("PreferenceValue", Type.GetType("System.String"))
            ' Each array element is read as an object with Name and Value keys, and yields one row
            ' in array order.
            JArr = JArray.Parse(RMResponse.ReturnData)
            For Each JObj In JArr
                NewRow = PFData.NewRow
                NewRow("Preference") = JObj.Item("Name")
                NewRow("PreferenceValue") = JObj.Item("Value")
                PFData.Rows.Add(NewRow)
            Next
        End If
        Return PFData
    End Function

    Public Function GetSystemConstants(ConnectionString As String) As PFDataResponse
        Return GetSystemConstants(ConnectionString, Nothing)
    End Function
    Public Function GetSystemConstants(BridgeParams As DbBridgeConnectionParams) As PFDataResponse
        Return GetSystemConstants(Nothing, BridgeParams)
    End Function
    ''' <summary>
    ''' Returns only the system-wide constants. ReturnCode is set to 0 whatever GetDataTable
    ''' returned.
    ''' </summary>
    Private Function GetSystemConstants(ConnectionString As String, BridgeParams As DbBridgeConnectionParams) As PFDataResponse
        Dim FuncResp As New PFDataResponse
        Dim SQLStmt As String
        Dim DataProv As New DataProvider

        SQLStmt = "Select SC.SystemConstantCode, SC.SystemConstantDescription, SC.SystemConstantValue " &
          "from SystemConstant SC "
        FuncResp.ReturnDataAsDataTable = DataProv.GetDataTable(ConnectionString, BridgeParams, SQLStmt)
        FuncResp.ReturnCode = 0
        Return FuncResp
    End Function

    Public Function GetConstantValuesForClient(ConnectionString As String, ClientID As Integer) As PFDataResponse
        Return GetConstantValuesForClient(ConnectionString, Nothing, ClientID)
    End Function
    Public Function GetConstantValuesForClient(BridgeParams As DbBridgeConnectionParams, ClientID As Integer) As PFDataResponse
        Return GetConstantValuesForClient(Nothing, BridgeParams, ClientID)
    End Function

    ''' <summary>
    ''' Returns the client's own constants followed by every system constant in one table. System
    ''' rows carry ClientID 0 so callers can tell the two sources apart, and UNION ALL keeps both
    ''' rows when a code exists in each. Column names come from the first select. The inner join
    ''' means a client row appears only when its code also exists in Constant.
    ''' </summary>
    Private Function GetConstantValuesForClient(ConnectionString As String, BridgeParams As DbBridgeConnectionParams,
                                                    ClientID As Integer) As PFDataResponse
        Dim FuncResp As New PFDataResponse
        Dim SQLStmt As String
        Dim DataProv As New DataProvider

        SQLStmt = "Select CC.ClientID, C.ConstantCode, C.ConstantDescription, CC.ConstantValue " &
          "from ClientConstant CC " &
          "inner join Constant C on CC.ConstantCode = C.ConstantCode " &
          "where CC.ClientID = " & ClientID.ToString & " UNION ALL " &
          "Select 0, SC.SystemConstantCode, SC.SystemConstantDescription, SC.SystemConstantValue " &
          "from SystemConstant SC "
        FuncResp.ReturnDataAsDataTable = DataProv.GetDataTable(ConnectionString, BridgeParams, SQLStmt)
        FuncResp.ReturnCode = 0
        Return FuncResp
    End Function

    Public Function GetConstantValuesForClientLocation(ConnectionString As String, ClientID As Integer, LocationID As Integer) As PFDataResponse
        Return GetConstantValuesForClientLocation(ConnectionString, Nothing, ClientID, LocationID)
    End Function
    Public Function GetConstantValuesForClientLocation(BridgeParams As DbBridgeConnectionParams, ClientID As Integer, LocationID As Integer) As PFDataResponse
        Return GetConstantValuesForClientLocation(Nothing, BridgeParams, ClientID, LocationID)
    End Function

    ''' <summary>
    ''' System rows are tagged ClientID 0 and LocationID -1. For example, a location with three
    ''' stored constants plus five system constants yields eight rows, and the last five carry 0 and
    ''' -1.
    ''' </summary>
    Private Function GetConstantValuesForClientLocation(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ClientID As Integer, LocationID As Integer) As PFDataResponse
        Dim FuncResp As New PFDataResponse
        Dim SQLStmt As String
        Dim DataProv As New DataProvider
        SQLStmt = "Select CLC.ClientID, CLC.LocationID, C.ConstantCode, C.ConstantDescription, CLC.ConstantValue " &
          "from ClientLocationConstant CLC " &
          "inner join Constant C on CLC.ConstantCode = C.ConstantCode " &
          "where CLC.ClientID = " & ClientID.ToString & " and CLC.LocationID =  " & LocationID.ToString & " UNION ALL " &
          "Select 0, -1, SC.SystemConstantCode, SC.SystemConstantDescription, SC.SystemConstantValue " &
          "from SystemConstant SC "
        FuncResp.ReturnDataAsDataTable = DataProv.GetDataTable(ConnectionString, BridgeParams, SQLStmt)
        FuncResp.ReturnCode = 0

        Return FuncResp
    End Function

    Public Function GetConstantValues(ConnectionString As String, Parms As GetConstantValueParms) As PFDataResponse
        Return GetConstantValues(ConnectionString, Nothing, Parms)
    End Function
    Public Function GetConstantValues(BridgeParams As DbBridgeConnectionParams, Parms As GetConstantValueParms) As PFDataResponse
        Return GetConstantValues(Nothing, BridgeParams, Parms)
    End Function
    ''' <summary>
    ''' Queries ClientLocationConstant only, with no system constants appended. Parms must not be
    ''' Nothing, since its lists are read directly.
    ''' </summary>
    Private Function GetConstantValues(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, Parms As GetConstantValueParms) As PFDataResponse
        Dim FuncResp As New PFDataResponse
        Dim SQLStmt As String
        Dim DataProv As New DataProvider
        Dim ClientWhere As String = String.Empty
        Dim LocationWhere As String = String.Empty
        Dim ConstantCodeWhere As String = String.Empty

        ' ClientIDs {3, 7} give "and CLC.ClientID in (3,7) ", and the integers need no quoting.
        If Parms.ClientIDs IsNot Nothing AndAlso Parms.ClientIDs.Count > 0 Then
            ClientWhere = String.Format("and CLC.ClientID in ({0}) ", String.Join(",", Parms.ClientIDs.Select(Function(x) x.ToString).ToArray))
        End If
        If Parms.LocationIDs IsNot Nothing AndAlso Parms.LocationIDs.Count > 0 Then
            LocationWhere = String.Format("and CLC.LocationID in ({0}) ", String.Join(",", Parms.LocationIDs.Select(Function(x) x.ToString).ToArray))
        End If
        If Parms.ConstantCodes IsNot Nothing AndAlso Parms.ConstantCodes.Count > 0 Then
            ' Each code is quoted and escaped on its own, so {"A", "B'C"} gives "and
            ' CLC.ConstantCode in ('A','B''C') ".
            ConstantCodeWhere = String.Format("and CLC.ConstantCode in ({0}) ", String.Join(",", Parms.ConstantCodes.Select(Function(x) String.Format("'{0}'", SqlQuote(x))).ToArray))
        End If
        ' The "where 1 = 1" lets every optional clause start with "and". With all three lists
        ' empty, the query returns every ClientLocationConstant row that joins to Constant.
        SQLStmt = String.Format("
            Select CLC.ClientID, CLC.LocationID, C.ConstantCode, C.ConstantDescription, CLC.ConstantValue 
            from ClientLocationConstant CLC 
            inner join Constant C on CLC.ConstantCode = C.ConstantCode
            where 1 = 1
            {0}
            {1}
            {2}
            ", ClientWhere, LocationWhere, ConstantCodeWhere)
        FuncResp.ReturnDataAsDataTable = DataProv.GetDataTable(ConnectionString, BridgeParams, SQLStmt)
        FuncResp.ReturnCode = 0
        Return FuncResp
    End Function

    Public Function GetConstantForClient(ConnectionString As String, ClientID As Integer, ConstantCode As String) As DataTable
        Return GetConstantForClient(ConnectionString, Nothing, ClientID, ConstantCode)
    End Function
    Public Function GetConstantForClient(BridgeParams As DbBridgeConnectionParams, ClientID As Integer, ConstantCode As String) As DataTable
        Return GetConstantForClient(Nothing, BridgeParams, ClientID, ConstantCode)
    End Function

    ''' <summary>
    ''' Returns the raw DataTable rather than a PFDataResponse, holding zero or more rows for the
    ''' client and code, with no fallback to system constants.
    ''' </summary>
    Private Function GetConstantForClient(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ClientID As Integer, ConstantCode As String) As DataTable
        Dim SQLStmt As String
        Dim DataProv As New DataProvider
        SQLStmt = "Select CC.ClientID, C.ConstantCode, C.ConstantDescription, CC.ConstantValue " &
        "from ClientConstant CC " &
        "inner join Constant C on CC.ConstantCode = C.ConstantCode " &
        "WHERE CC.ClientID = " & ClientID.ToString & " AND CC.ConstantCode = '" & SqlQuote(ConstantCode) & "' "
        Return DataProv.GetDataTable(ConnectionString, BridgeParams, SQLStmt)
    End Function

    Public Function GetValueForClientLocationConstant(ConnectionString As String, ClientID As Integer, LocationID As Integer, ConstantCode As String) As DataTable
        Return GetValueForClientLocationConstant(ConnectionString, Nothing, ClientID, LocationID, ConstantCode)
    End Function
    Public Function GetValueForClientLocationConstant(BridgeParams As DbBridgeConnectionParams, ClientID As Integer, LocationID As Integer, ConstantCode As String) As DataTable
        Return GetValueForClientLocationConstant(Nothing, BridgeParams, ClientID, LocationID, ConstantCode)
    End Function

    ''' <summary>
    ''' Filters on LocationID as well but does not select it, so the result has the same columns as
    ''' GetConstantForClient.
    ''' </summary>
    Private Function GetValueForClientLocationConstant(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ClientID As Integer, LocationID As Integer, ConstantCode As String) As DataTable
        Dim SQLStmt As String
        Dim DataProv As New DataProvider

        SQLStmt = "Select CLC.ClientID, C.ConstantCode, C.ConstantDescription, CLC.ConstantValue " &
        "from ClientLocationConstant CLC " &
        "inner join Constant C on CLC.ConstantCode = C.ConstantCode " &
        "WHERE CLC.ClientID = " & ClientID.ToString & " AND CLC.LocationID = " & LocationID.ToString &
        " AND CLC.ConstantCode = '" & SqlQuote(ConstantCode) & "' "
        Return DataProv.GetDataTable(ConnectionString, BridgeParams, SQLStmt)
    End Function

    Public Function AddConstant(ConnectionString As String, Code As String, Description As String, DefaultValue As String) As Integer
        Return AddConstant(Nothing, ConnectionString, Code, Description, DefaultValue)
    End Function
    Public Function AddConstant(BridgeParams As DbBridgeConnectionParams, Code As String, Description As String, DefaultValue As String) As Integer
        Return AddConstant(BridgeParams, Nothing, Code, Description, DefaultValue)
    End Function
    ''' <summary>
    ''' Unlike most workers here, this one takes BridgeParams before ConnectionString, and its
    ''' public overloads pass them in that order. It inserts only the definition. The client and
    ''' location readers join from ClientConstant or ClientLocationConstant, so they do not list the
    ''' new code until rows are created there.
    ''' </summary>
    Private Function AddConstant(BridgeParams As DbBridgeConnectionParams, ConnectionString As String, Code As String, Description As String, DefaultValue As String) As Integer
        Dim SQLStmt As String
        Dim DataProv As New DataProvider

        SQLStmt = "insert into Constant (ConstantCode, ConstantDescription, ConstantDefaultValue) " &
                    "Values ('" & SqlQuote(Code) & "', '" & SqlQuote(Description) & "', '" & SqlQuote(DefaultValue) & "') "
        Return DataProv.ExecuteSQLStatement(ConnectionString, BridgeParams, SQLStmt)
    End Function

    Public Function EditConstant(ConnectionString As String, ConstantCode As String, Description As String, DefaultValue As String) As Integer
        Return EditConstant(Nothing, ConnectionString, ConstantCode, Description, DefaultValue)
    End Function
    Public Function EditConstant(BridgeParams As DbBridgeConnectionParams, ConstantCode As String, Description As String, DefaultValue As String) As Integer
        Return EditConstant(BridgeParams, Nothing, ConstantCode, Description, DefaultValue)
    End Function
    ''' <summary>
    ''' Uses the same argument order as AddConstant. It changes only the definition, so existing
    ''' client and location values keep what they hold.
    ''' </summary>
    Private Function EditConstant(BridgeParams As DbBridgeConnectionParams, ConnectionString As String, ConstantCode As String, Description As String, DefaultValue As String) As Integer
        Dim SQLStmt As String
        Dim DataProv As New DataProvider

        SQLStmt = "update Constant set ConstantDescription = '" & SqlQuote(Description) & "', ConstantDefaultValue = '" & SqlQuote(DefaultValue) &
                  "' where ConstantCode = '" & SqlQuote(ConstantCode) & "' "
        Return DataProv.ExecuteSQLStatement(ConnectionString, BridgeParams, SQLStmt)
    End Function

    Public Function EditConstantValueForClient(ConnectionString As String, ClientID As Integer, ConstantCode As String, Value As String) As Integer
        Return EditConstantValueForClient(ConnectionString, Nothing, ClientID, ConstantCode, Value)
    End Function
    Public Function EditConstantValueForClient(BridgeParams As DbBridgeConnectionParams, ClientID As Integer, ConstantCode As String, Value As String) As Integer
        Return EditConstantValueForClient(Nothing, BridgeParams, ClientID, ConstantCode, Value)
    End Function

    ''' <summary>
    ''' Updates an existing row only. If the client has no row for the code, nothing is inserted, so
    ''' CreateConstantsForClient or AddConstantToClients must have created that row first.
    ''' </summary>
    Private Function EditConstantValueForClient(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ClientID As Integer, ConstantCode As String, Value As String) As Integer
        Dim SQLStmt As String
        Dim DataProv As New DataProvider

        SQLStmt = "Update ClientConstant set ConstantValue = '" & SqlQuote(Value) & "' " &
                "Where ClientID = " & ClientID.ToString & " And ConstantCode = '" & SqlQuote(ConstantCode) & "' "
        Return DataProv.ExecuteSQLStatement(ConnectionString, BridgeParams, SQLStmt)
    End Function
    Public Function EditConstantValueForClientLocation(ConnectionString As String, ClientID As Integer, LocationID As Integer, ConstantCode As String, Value As String) As Integer
        Return EditConstantValueForClientLocation(ConnectionString, Nothing, ClientID, LocationID, ConstantCode, Value)
    End Function
    Public Function EditConstantValueForClientLocation(BridgeParams As DbBridgeConnectionParams, ClientID As Integer, LocationID As Integer, ConstantCode As String, Value As String) As Integer
        Return EditConstantValueForClientLocation(Nothing, BridgeParams, ClientID, LocationID, ConstantCode, Value)
    End Function

    ''' <summary>
    ''' Updates an existing row only. Rows for a location come from
    ''' CreateConstantsForClientLocation.
    ''' </summary>
    Private Function EditConstantValueForClientLocation(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ClientID As Integer, LocationID As Integer, ConstantCode As String, Value As String) As Integer
        Dim SQLStmt As String
        Dim DataProv As New DataProvider

        SQLStmt = "Update ClientLocationConstant set ConstantValue = '" & SqlQuote(Value) & "' " &
                "Where ClientID = " & ClientID.ToString & " And LocationID = " & LocationID.ToString & " And ConstantCode = '" & SqlQuote(ConstantCode) & "' "
        Return DataProv.ExecuteSQLStatement(ConnectionString, BridgeParams, SQLStmt)
    End Function

    Public Function AddConstantToClients(ConnectionString As String, ConstantCode As String, ConstantDefaultValue As String) As Integer
        Return AddConstantToClients(ConnectionString, Nothing, ConstantCode, ConstantDefaultValue)
    End Function
    Public Function AddConstantToClients(BridgeParams As DbBridgeConnectionParams, ConstantCode As String, ConstantDefaultValue As String) As Integer
        Return AddConstantToClients(Nothing, BridgeParams, ConstantCode, ConstantDefaultValue)
    End Function

    ''' <summary>
    ''' Adds one ClientConstant row per Client row, each with the given value. The insert has no
    ''' column list, so it depends on ClientConstant's columns being ClientID, ConstantCode and
    ''' ConstantValue in that order.
    ''' </summary>
    Private Function AddConstantToClients(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ConstantCode As String, ConstantDefaultValue As String) As Integer
        Dim SQLStmt As String
        Dim DataProv As New DataProvider

        SQLStmt = "insert into ClientConstant Select CL.ClientID, '" & SqlQuote(ConstantCode) & "', '" & SqlQuote(ConstantDefaultValue) & "' " &
                    "From Client CL "
        Return DataProv.ExecuteSQLStatement(ConnectionString, BridgeParams, SQLStmt)
    End Function

    Public Function GetConstants(ConnectionString As String) As DataTable
        Return GetConstants(ConnectionString, Nothing)
    End Function
    Public Function GetConstants(BridgeParams As DbBridgeConnectionParams) As DataTable
        Return GetConstants(Nothing, BridgeParams)
    End Function

    ''' <summary>
    ''' Lists the constant definitions and their defaults, independent of any client.
    ''' </summary>
    Private Function GetConstants(ConnectionString As String, BridgeParams As DbBridgeConnectionParams) As DataTable
        Dim DataProv As New DataProvider
        Dim SQLStmt As String

        SQLStmt = "Select C.ConstantCode, C.ConstantDescription, C.ConstantDefaultValue " &
        "from Constant C "
        Return DataProv.GetDataTable(ConnectionString, BridgeParams, SQLStmt)
    End Function

    Public Function GetControlInteger(ConnectionString As String, ColumnName As String) As Integer
        Return GetControlInteger(ConnectionString, Nothing, ColumnName)
    End Function
    Public Function GetControlInteger(BridgeParams As DbBridgeConnectionParams, ColumnName As String) As Integer
        Return GetControlInteger(Nothing, BridgeParams, ColumnName)
    End Function

    ''' <summary>
    ''' Loads the whole Control table and reads ColumnName from its only row. It returns -1 when the
    ''' table does not have exactly one row or when the value is not numeric, including DBNull, so a
    ''' stored -1 can't be told apart from those cases. A ColumnName that is not in the table makes
    ''' the row indexer throw.
    ''' </summary>
    Private Function GetControlInteger(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ColumnName As String) As Integer
        Dim dtControlTable As DataTable
        Dim DataProv As New DataProvider
        Dim SQLStmt As String

        SQLStmt = "Select * from Control "
        dtControlTable = DataProv.GetDataTable(ConnectionString, BridgeParams, SQLStmt)
        If dtControlTable.Rows.Count <> 1 Then
            GetControlInteger = -1
        Else
            If Not (IsNumeric(dtControlTable(0)(ColumnName))) Then
                GetControlInteger = -1
            Else
                ' CInt rounds half to even, so a stored 2.5 reads as 2 and 3.5 reads as 4.
                GetControlInteger = CInt(dtControlTable(0)(ColumnName))
            End If
        End If
    End Function

    Public Function SetControlInteger(ConnectionString As String, ColumnName As String, ColumnValue As Integer) As Integer
        Return SetControlInteger(ConnectionString, Nothing, ColumnName, ColumnValue)
    End Function
    Public Function SetControlInteger(BridgeParams As DbBridgeConnectionParams, ColumnName As String, ColumnValue As Integer) As Integer
        Return SetControlInteger(Nothing, BridgeParams, ColumnName, ColumnValue)
    End Function
    ''' <summary>
    ''' ColumnName goes into the SQL unquoted, so it must be a real column name. Only the row with
    ''' ControlID 1 is updated, while GetControlInteger reads whichever single row exists, so the
    ''' two agree only when that row has ControlID 1.
    ''' </summary>
    Private Function SetControlInteger(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ColumnName As String, ColumnValue As Integer) As Integer
        Dim SQLStmt As String
        Dim DataProv As New DataProvider

        SQLStmt = "update Control SET " & ColumnName & " = " & ColumnValue.ToString & " WHERE ControlID = " & OnlyControlID.ToString
        Return DataProv.ExecuteSQLStatement(ConnectionString, BridgeParams, SQLStmt)
    End Function

    ''' <summary>
    ''' With GetFirstDateOfPayPeriod, gives the bounds of the half-month period that ended most
    ''' recently before SubjectDate. On day 16 or later that period is days 1 to 15 of the same
    ''' month; otherwise it runs from day 16 to the last day of the previous month. For example, the
    ''' 10th of March gives the last day of February, which is the 29th when IsLeapYear holds.
    ''' </summary>
    Public Function GetLastDateOfPayPeriod(SubjectDate As Date) As Date
        Dim dayOfMonth As Integer
        Dim monthOfYear As Integer
        Dim yearOfDate As Integer

        dayOfMonth = DateAndTime.Day(SubjectDate)
        monthOfYear = DateAndTime.Month(SubjectDate)
        yearOfDate = DateAndTime.Year(SubjectDate)
        If dayOfMonth >= 16 Then 'Second half of month, so the previous period ends on the 15th
            dayOfMonth = 15
        Else 'First half of month, so the previous period ends on the last day of the previous month
            If monthOfYear = 1 Then 'Month passed was January, so return December of the previous year.
                monthOfYear = 12
                yearOfDate = yearOfDate - 1
            Else
                monthOfYear = monthOfYear - 1
            End If
            ' Selects the last day of the previous month now held in monthOfYear.
            Select Case monthOfYear
                Case 1, 3, 5, 7, 8, 10, 12
                    dayOfMonth = 31
                Case 2
                    If IsLeapYear(yearOfDate) Then
                        dayOfMonth = 29
                    Else
                        dayOfMonth = 28
                    End If
                Case 4, 6, 9, 11
                    dayOfMonth = 30
            End Select
        End If
        ' The string is built month first, so Convert.ToDateTime depends on the current culture
        ' reading it as month/day/year. The result is always at midnight.
        GetLastDateOfPayPeriod = Convert.ToDateTime(monthOfYear.ToString & "/" & dayOfMonth.ToString & "/" & yearOfDate.ToString)
    End Function

    ''' <summary>
    ''' Day 20 of a month gives the 1st of that month, and day 5 of January gives the 16th of
    ''' December of the previous year.
    ''' </summary>
    Public Function GetFirstDateOfPayPeriod(SubjectDate As Date) As Date
        Dim dayOfMonth As Integer
        Dim monthOfYear As Integer
        Dim yearOfDate As Integer

        dayOfMonth = DateAndTime.Day(SubjectDate)
        monthOfYear = DateAndTime.Month(SubjectDate)
        yearOfDate = DateAndTime.Year(SubjectDate)
        If dayOfMonth >= 16 Then 'Second half of month, so the previous period begins on the 1st
            dayOfMonth = 1
        Else 'First half of month, so the previous period begins on the 16th of the previous month
            dayOfMonth = 16
            If monthOfYear = 1 Then 'Month passed was January, so return December of the previous year.
                monthOfYear = 12
                yearOfDate = yearOfDate - 1
            Else
                monthOfYear = monthOfYear - 1
            End If
        End If
        ' Uses the same month-first, culture-dependent parse as GetLastDateOfPayPeriod.
        GetFirstDateOfPayPeriod = CDate(monthOfYear & DateSeparator & dayOfMonth & DateSeparator & yearOfDate)
    End Function

    ''' <summary>
    ''' Drops the time of day along with the day.
    ''' </summary>
    Public Shared Function GetFirstDateOfMonth(ByVal SubjectDate As Date) As Date
        Return New DateTime(SubjectDate.Year, SubjectDate.Month, 1)
    End Function

    ''' <summary>
    ''' Stepping to the first of the next month and back one day covers every month length. Any day
    ''' in a leap-year February ends on the 29th, and December rolls into January of the next year
    ''' before stepping back.
    ''' </summary>
    Public Shared Function GetLastDateOfMonth(ByVal SubjectDate As Date) As Date
        Dim dtTempDate As Date

        dtTempDate = New DateTime(SubjectDate.Year, SubjectDate.Month, 1)
        dtTempDate = dtTempDate.AddMonths(1)
        Return dtTempDate.AddDays(-1)
    End Function

    ''' <summary>
    ''' Follows the Gregorian rule: 1900 is divisible by 100 but not by 400, so it returns false,
    ''' while 2000 is divisible by 400, so it returns true.
    ''' </summary>
    Public Function IsLeapYear(iYear As Integer) As Boolean
        If iYear Mod 4 = 0 Then 'Every fourth year it's a leap year
            If iYear Mod 100 = 0 Then 'Unless it is a centesimal year
                If iYear Mod 400 = 0 Then 'In which case, every fourth centesimal year it is a leap year.
                    IsLeapYear = True
                Else
                    IsLeapYear = False
                End If
            Else
                IsLeapYear = True 'Year is not centesimal, so it is a leap year
            End If
        Else
            IsLeapYear = False 'Year is not divisble by 4, so it cannot be a leap year.
        End If
    End Function

    ''' <summary>
    ''' Posts {"UserDefinedFieldID":...,"Value":...}, serialized from a fresh instance of this
    ''' class. The response is returned as ProcessRMAPIError left it, with no further handling.
    ''' </summary>
    Public Function UpdateUserDefinedField(RestURL As String, APIToken As String, UserDefinedFieldID As Integer, UserDefinedValue As String) As PFDataResponse
        Dim APIHelper As New RentManagerAPIHelper
        Dim FuncResp As New PFDataResponse
        Dim RequestString As String
        Dim RMResponse As RMAPIResponse
        Dim JSONData As String

        RequestString = "/System/UserDefinedValues"
        JSONData = JsonConvert.SerializeObject(New PFDataSystem With {.UserDefinedFieldID = UserDefinedFieldID, .Value = UserDefinedValue})
        RMResponse = APIHelper.PostRentManagerData(RestURL, APIToken, RequestString, JSONData)
        FuncResp.ProcessRMAPIError(RMResponse, False)

        UpdateUserDefinedField = FuncResp
    End Function

    Public Enum DateStatus
        DateStatusPast = 0
        DateStatusCurrent = 1
        DateStatusFuture = 2
    End Enum

    ''' <summary>
    ''' Both bounds are inclusive, so a SubjectDate equal to FromDate or ToDate is Current. A
    ''' SubjectDate before the range gives Future and one after it gives Past, which places the
    ''' range relative to SubjectDate. The comparison includes the time of day, so a ToDate at
    ''' midnight excludes later times on that day.
    ''' </summary>
    Public Function GetDateStatus(SubjectDate As Date, FromDate As Date, ToDate As Date) As DateStatus
        If SubjectDate < FromDate Then
            Return DateStatus.DateStatusFuture
        ElseIf SubjectDate > ToDate Then
            Return DateStatus.DateStatusPast
        Else
            Return DateStatus.DateStatusCurrent
        End If
    End Function

    ''' <summary>
    ''' Matches "t" or "true" in any letter case, and exactly "1". A Boolean True converts to "True"
    ''' and so maps to True. DBNull, "Y", "yes", "-1" and " true" with spaces all map to False.
    ''' </summary>
    Public Function ConvertToBoolean(ByVal Value As Object) As Boolean
        Dim ValueMod As String

        'A null value is always false.
        If Value Is Nothing Then
            Return False
        End If

        ValueMod = Value.ToString

        ' Or evaluates all three comparisons, but the result is the same as with OrElse.
        If ValueMod.ToUpper = "T" Or
            ValueMod.ToUpper = "TRUE" Or
            ValueMod = "1" Then
            ConvertToBoolean = True
        Else
            ConvertToBoolean = False
        End If
    End Function

    ''' <summary>
    ''' Builds a name/value/description table in the same way as GetRentManagerSystemPreferences,
    ''' again with no columns on failure. Enumeration is appended to the query string unencoded, so
    ''' it must hold only characters valid there. Value is an Int32 column, so each element's Value
    ''' must convert to an integer or the assignment throws.
    ''' </summary>
    Public Function GetRentManagerAPIInformation(RestURL As String, APIToken As String, Enumeration As String) As DataTable
        Dim APIHelper As New RentManagerAPIHelper
        Dim FuncResp As New PFDataResponse
        Dim RequestString As String
        Dim RMResponse As RMAPIResponse
        Dim PFData As New DataTable
        Dim JArr As JArray
        Dim NewRow As DataRow
        Dim JObj As JObject

        RequestString = "/APIInformation/EnumerationInformation?name=" & Enumeration
        RMResponse = APIHelper.GetRentManagerData(RestURL, APIToken, RequestString)
        FuncResp.ProcessRMAPIError(RMResponse, False)
        If FuncResp.ReturnCode = 0 Then
            PFData.Columns.Add("Name", Type.GetType("System.String"))
            PFData.Columns.Add("Value", Type.GetType("System.Int32"))
            PFData.Columns.Add("Description", Type.GetType("System.String"))
            JArr = JArray.Parse(RMResponse.ReturnData)
            For Each JObj In JArr
                NewRow = PFData.NewRow
                NewRow("Name") = JObj.Item("Name")
                NewRow("Value") = JObj.Item("Value")
                NewRow("Description") = JObj.Item("Description")
                PFData.Rows.Add(NewRow)
            Next
        End If
        Return PFData
    End Function

    Public Enum OwnerBalanceWhereOverdraftOccurs
        Zero = 1
        SecurityDeposit = 2
        ReserveAmount = 3
        SecurityDepositPlusReserveAmount = 4
    End Enum

    ''' <summary>
    ''' Returns True for SecurityDeposit (2) and SecurityDepositPlusReserveAmount (4). Zero,
    ''' ReserveAmount and any undefined number give False.
    ''' </summary>
    Public Function DoesOwnerOverdraftIncludeSecurityDeposits(BalanceWhereOverdraftOccurs As OwnerBalanceWhereOverdraftOccurs) As Boolean
        Select Case BalanceWhereOverdraftOccurs
            Case OwnerBalanceWhereOverdraftOccurs.SecurityDeposit, OwnerBalanceWhereOverdraftOccurs.SecurityDepositPlusReserveAmount
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns True for ReserveAmount (3) and SecurityDepositPlusReserveAmount (4), so 4 is the
    ''' only value for which both predicates hold.
    ''' </summary>
    Public Function DoesOwnerOverdraftIncludeSecurityReserves(BalanceWhereOverdraftOccurs As OwnerBalanceWhereOverdraftOccurs) As Boolean
        Select Case BalanceWhereOverdraftOccurs
            Case OwnerBalanceWhereOverdraftOccurs.SecurityDepositPlusReserveAmount, OwnerBalanceWhereOverdraftOccurs.ReserveAmount
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Passes the processed response to CreateUserDefinedFieldDatatable whatever its ReturnCode, so
    ''' that method decides what an error yields.
    ''' </summary>
    Public Function GetUserDefinedFields(RestURL As String, APIToken As String) As DataTable
        Dim APIHelper As New RentManagerAPIHelper
        Dim RequestString As String
        Dim RMResponse As RMAPIResponse
        Dim FuncResp As New PFDataResponse
        Dim UserDefinedFieldsList As UserDefinedFields

        RequestString = "/System/UserDefinedFields"
        RMResponse = APIHelper.GetRentManagerData(RestURL, APIToken, RequestString)
        FuncResp.ProcessRMAPIError(RMResponse, False)
        UserDefinedFieldsList = New UserDefinedFields
        Return UserDefinedFieldsList.CreateUserDefinedFieldDatatable(FuncResp)
    End Function

    Public Enum VendorToUseOnPropertyChargeBackBill
        ManagementCompanyVendorInRentManager = 0
        ThisVendor = 1
    End Enum

    Public Enum PropertyToUseOnLanviViaSubscriptionBill
        ManagementCompanyPropertyInRentManager = 0
        ThisProperty = 1
    End Enum

    Public Enum OwnershipLevel
        Ownership = 1
        EntirePortfolioPerBank = 2
    End Enum

    Public Function CreateConstantsForClient(ConnectionString As String, ClientID As Integer) As PFDataResponse
        Return CreateConstantsForClient(ConnectionString, Nothing, ClientID)
    End Function
    Public Function CreateConstantsForClient(BridgeParams As DbBridgeConnectionParams, ClientID As Integer) As PFDataResponse
        Return CreateConstantsForClient(Nothing, BridgeParams, ClientID)
    End Function
    ''' <summary>
    ''' Copies every Constant definition into ClientConstant for the client, seeding each value with
    ''' ConstantDefaultValue. The insert has no column list, so it relies on ClientConstant's column
    ''' order.
    ''' </summary>
    Private Function CreateConstantsForClient(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ClientID As Integer) As PFDataResponse
        Dim StatementAffectedCount As Integer
        Dim SQLStmt As String
        Dim DataProv As New DataProvider
        Dim FuncResp As New PFDataResponse

        SQLStmt = "insert into ClientConstant select " & ClientID.ToString & ", C.ConstantCode, C.ConstantDefaultValue " &
        "From Constant C "
        StatementAffectedCount = DataProv.ExecuteSQLStatement(ConnectionString, BridgeParams, SQLStmt)
        ' Maps the ExecuteSQLStatement result so that 0 gives ReturnCode 0 and any other value
        ' gives -2 with the message.
        If StatementAffectedCount = 0 Then
            FuncResp.ReturnCode = 0
        Else
            FuncResp.ReturnCode = -2
            FuncResp.ErrorMessage = "Error generating constants for client."
        End If

        Return FuncResp
    End Function
    Public Function CreateConstantsForClientLocation(ConnectionString As String, ClientID As Integer, LocationID As Integer) As PFDataResponse
        Return CreateConstantsForClientLocation(ConnectionString, Nothing, ClientID, LocationID)
    End Function
    Public Function CreateConstantsForClientLocation(BridgeParams As DbBridgeConnectionParams, ClientID As Integer, LocationID As Integer) As PFDataResponse
        Return CreateConstantsForClientLocation(Nothing, BridgeParams, ClientID, LocationID)
    End Function
    ''' <summary>
    ''' Seeds ClientLocationConstant with client, location, code and default, in column order,
    ''' because the insert names no columns. It uses the same result mapping and message text as
    ''' CreateConstantsForClient.
    ''' </summary>
    Private Function CreateConstantsForClientLocation(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, ClientID As Integer, LocationID As Integer) As PFDataResponse
        Dim StatementAffectedCount As Integer
        Dim SQLStmt As String
        Dim DataProv As New DataProvider
        Dim FuncResp As New PFDataResponse

        SQLStmt = "insert into ClientLocationConstant select " & ClientID.ToString & ", " & LocationID.ToString & ", C.ConstantCode, C.ConstantDefaultValue " &
        "From Constant C "
        StatementAffectedCount = DataProv.ExecuteSQLStatement(ConnectionString, BridgeParams, SQLStmt)
        If StatementAffectedCount = 0 Then
            FuncResp.ReturnCode = 0
        Else
            FuncResp.ReturnCode = -2
            FuncResp.ErrorMessage = "Error generating constants for client."
        End If

        Return FuncResp
    End Function

    ''' <summary>
    ''' Lists only drives that report IsReady, because reading the size or format of a drive that is
    ''' not ready throws an IOException. The size columns hold bytes as Int64.
    ''' </summary>
    Public Function GetDrives() As DataTable
        Dim DT As New DataTable
        Dim drive As IO.DriveInfo
        Dim DR As DataRow

        DT.Columns.Add("Name", Type.GetType("System.String"))
        DT.Columns.Add("Type", Type.GetType("System.String"))
        DT.Columns.Add("VolumeLabel", Type.GetType("System.String"))
        DT.Columns.Add("DriveFormat", Type.GetType("System.String"))
        DT.Columns.Add("AvailableFreeSpace", Type.GetType("System.Int64"))
        DT.Columns.Add("TotalFreeSpace", Type.GetType("System.Int64"))
        DT.Columns.Add("TotalSize", Type.GetType("System.Int64"))
        For Each drive In IO.DriveInfo.GetDrives()

            ' Check if the drive is ready.
            If drive.IsReady Then
                DR = DT.NewRow
                ' Store the drive name in the output.
                DR.Item("Name") = drive.Name

                ' Store the drive type in the output.
                DR.Item("Type") = drive.DriveType

                ' Store the volume label, if any, in the output.
                DR.Item("VolumeLabel") = drive.VolumeLabel

                ' Store the drive format, for example, NTFS, in the output.
                DR.Item("DriveFormat") = drive.DriveFormat

                ' Store the free space available to the current user in the output.
                DR.Item("AvailableFreeSpace") = drive.AvailableFreeSpace

                ' Store the total free space on the drive in the output.
                DR.Item("TotalFreeSpace") = drive.TotalFreeSpace

                ' Store the total size of the drive in the output.
                DR.Item("TotalSize") = drive.TotalSize
                DT.Rows.Add(DR)
            End If
        Next drive
        Return DT
    End Function

    ''' <summary>
    ''' Renders the GetDrives output as an HTML table and sends it as one HTML email to the
    ''' recipients in Parms, returning SendEmail's response. Parms must not be Nothing.
    ''' </summary>
    Public Function EmailDriveInfo(RestURL As String, APIToken As String, Parms As EmailDriveSummaryParms) As PFDataResponse
        Dim Body As String = "Below is information regarding the drives on the server:<br><br><table border='1' cellpadding='5' cellspacing='1'>" &
            "<tr style='background-color: #D3D3D3;'><th>Name</th><th>Type</th><th>Volume Label</th><th>Drive Format</th>" &
            "<th>Free Space (GB)</th><th>Total Space (GB)</th><th>% Available</th></tr>"
        ' Equals 1/1024^3 (1/1,073,741,824) and converts bytes to binary gigabytes, so
        ' 536,870,912,000 bytes times this value gives 500.
        Dim GBMultiplier As Decimal = 0.000000000931322574615478D
        Dim DriveData As DataTable = GetDrives()
        Dim Dr As DataRow

        ' The Free Space column uses AvailableFreeSpace, the space open to the current user, and
        ' N0 rounds to whole numbers. For example, 128,849,018,880 bytes free out of
        ' 515,396,075,520 prints 120, 480 and 25. A drive whose TotalSize is 0 makes the Decimal
        ' division throw a DivideByZeroException.
        For Each Dr In DriveData.Rows
            Body += "<tr><td>" & Dr.Item("Name") & "</td><td>" & Dr.Item("Type") & "</td><td>" & Dr.Item("VolumeLabel") & "</td>" &
                "<td>" & Dr.Item("DriveFormat") & "</td><td align='right'>" & Convert.ToDecimal(Dr.Item("AvailableFreeSpace") * GBMultiplier).ToString("N0") & "</td>" &
                "<td align='right'>" & Convert.ToDecimal(Dr.Item("TotalSize") * GBMultiplier).ToString("N0") & "</td>" &
                "<td align='right'>" & (Convert.ToDecimal(Dr.Item("AvailableFreeSpace")) / Convert.ToDecimal(Dr.Item("TotalSize")) * 100).ToString("N0") & "</td>" & "</tr>"
        Next
        Body += "</table>"
        Return (New Emails With {.FromAddress = "alerts@mailer.example", .FromName = "Alvinex", .DisplayName = "Alvinex",
               .IsHTML = True, .Subject = "Server Drive Space Summary", .ToAddresses = Parms.ToRecipients, .CC = Parms.CcRecipients,
               .BCC = Parms.BccRecipients, .EmailSentFolder = 1, .BodyText = Body}).SendEmail(RestURL, APIToken)
    End Function

    ''' <summary>
    ''' "123.456.7890 ext 12" strips to the 12 digits "123456789012" and becomes "(123) 456-7890 x
    ''' 12". Input with fewer than 10 digits comes back as given, not stripped, and a Nothing input
    ''' makes Regex.Replace throw an ArgumentNullException.
    ''' </summary>
    Public Shared Function FormatPhoneNumber(phoneNumber As String) As String
        ' Remove any non-numeric characters from the input
        Dim digits As String = System.Text.RegularExpressions.Regex.Replace(phoneNumber, "[^\d]", "")

        ' Only 10 digits, or more than 10 with an extension, are formatted
        If digits.Length = 10 Then
            ' Format as (xxx) xxx-xxxx
            Return String.Format("({0}) {1}-{2}", digits.Substring(0, 3), digits.Substring(3, 3), digits.Substring(6))
        ElseIf digits.Length > 10 Then
            ' Format as (xxx) xxx-xxxx x nnnn (with extension)
            Return String.Format("({0}) {1}-{2} x {3}", digits.Substring(0, 3), digits.Substring(3, 3), digits.Substring(6, 4), digits.Substring(10))
        Else
            ' Invalid number of digits
            Return phoneNumber
        End If
    End Function

    ''' <summary>
    ''' Minutes are the floored total, so hours fold into them: 1 h 2 min 5.9 s has TotalMinutes
    ''' 62.098 and prints "62 minutes 5 seconds". Seconds is the truncated component. When endTime
    ''' precedes startTime both parts go negative, so -30 s prints "-1 minutes -30 seconds", since
    ''' Floor(-0.5) is -1.
    ''' </summary>
    Public Shared Function CalculateDuration(startTime As DateTime, endTime As DateTime) As String
        Dim duration As TimeSpan = endTime.Subtract(startTime)
        Dim minutes As Integer = Convert.ToInt32(Math.Floor(duration.TotalMinutes))
        Dim seconds As Integer = duration.Seconds

        Return String.Format("{0} minutes {1} seconds", minutes, seconds)
    End Function

    ''' <summary>
    ''' Copies by reflection the public instance properties of the static type T that have both
    ''' accessors. Properties that exist only on a derived runtime type are skipped, and
    ''' reference-type values are shared rather than cloned. An indexed property with both accessors
    ''' would make GetValue throw, since no index is passed.
    ''' </summary>
    Public Shared Sub CopyProperties(Of T)(source As T, destination As T)
        For Each prop In GetType(T).GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
            If prop.CanRead AndAlso prop.CanWrite Then
                Dim value = prop.GetValue(source, Nothing)
                prop.SetValue(destination, value, Nothing)
            End If
        Next
    End Sub


    ''' <summary>
    ''' A Date literal with only a time takes January 1 of year 1 as its date, so this equals the
    ''' default Date value, Date.MinValue.
    ''' </summary>
    Public Const NothingDate As Date = #12:00:00 AM#
End Class
