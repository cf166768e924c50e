''' <summary>
''' Reads and adds rows of the [User] table through DataProvider, reaching the database either by a
''' connection string or by DbBridgeConnectionParams. Each public overload fills in one of the two
''' and passes Nothing for the other to a private method that holds the SQL, so both routes share
''' one query. Queries are built as text, with string values passed through SqlText. AddUser first
''' looks up the user name with GetUserForClientAndUserName and inserts only if it is free,
''' reporting the outcome through ReturnCode and ReturnDataAsInteger.
''' </summary>
Public Class AlvinexUser


#Region "Exposed Public Functions"
	Public Function GetUsersForClient(ByVal ConnectionString As String, ByVal ClientID As Integer) As DataTable
		Return GetUsersForClient(ConnectionString, Nothing, ClientID)
	End Function
	Public Function GetUsersForClient(ByVal BridgeParams As DbBridgeConnectionParams, ByVal ClientID As Integer) As DataTable
		Return GetUsersForClient(Nothing, BridgeParams, ClientID)
	End Function
	''' <summary>
	''' Returns the user rows of one client, both active and inactive. ClientID is an Integer, so it
	''' goes into the SQL unquoted.
	''' </summary>
	Private Function GetUsersForClient(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal ClientID As Integer) As DataTable

		Dim SQL As String
		Dim DAL As DataProvider

		SQL = "select " & _
					 "U.ClientID, " & _
					 "U.UserID, " & _
					 "U.IsActive, " & _
					 "U.IsAdmin, " & _
					 "U.UserName, " & _
					 "U.EncryptedPassword, " & _
					 "U.Salutation, " & _
					 "U.FirstName, " & _
					 "U.MiddleName, " & _
					 "U.LastName, " & _
					 "U.Suffix, " & _
					 "U.Email " & _
				"From [User] U " & _
				"where U.ClientID = " & ClientID.ToString & " "

		DAL = New DataProvider
		Return DAL.GetDataTable(ConnectionString, BridgeParams, SQL)

	End Function
	Public Function GetUserForClientAndUserName(ByVal ConnectionString As String, ByVal ClientID As Integer, ByVal UserName As String) As DataTable
		Return GetUserForClientAndUserName(ConnectionString, Nothing, ClientID, UserName)
	End Function
	Public Function GetUserForClientAndUserName(ByVal BridgeParams As DbBridgeConnectionParams, ByVal ClientID As Integer, ByVal UserName As String) As DataTable
		Return GetUserForClientAndUserName(Nothing, BridgeParams, ClientID, UserName)
	End Function
	''' <summary>
	''' Narrows the client query to one user name. AddUser also runs this query as its duplicate
	''' check before inserting.
	''' </summary>
	Private Function GetUserForClientAndUserName(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal ClientID As Integer, ByVal UserName As String) As DataTable

		Dim SQL As String
		Dim DAL As DataProvider

		SQL = "select " & _
					 "U.ClientID, " & _
					 "U.UserID, " & _
					 "U.IsActive, " & _
					 "U.IsAdmin, " & _
					 "U.UserName, " & _
					 "U.EncryptedPassword, " & _
					 "U.Salutation, " & _
					 "U.FirstName, " & _
					 "U.MiddleName, " & _
					 "U.LastName, " & _
					 "U.Suffix, " & _
					 "U.Email " & _
				"From [User] U " & _
				"where U.ClientID = " & ClientID.ToString & " and " & _
				" U.UserName = '" & SqlText(UserName) & "' "

		DAL = New DataProvider
		Return DAL.GetDataTable(ConnectionString, BridgeParams, SQL)

	End Function

	Public Function AddUser(ByVal ConnectionString As String, ByVal ClientID As Integer, ByVal FirstName As String, ByVal MiddleName As String, ByVal LastName As String, ByVal Suffix As String, ByVal Salutation As String, ByVal Email As String, ByVal UserName As String, ByVal Password As String, ByVal IsAdmin As Boolean, ByVal IsActive As Boolean) As PFDataResponse
		Return AddUser(ConnectionString, Nothing, ClientID, FirstName, MiddleName, LastName, Suffix, Salutation, Email, UserName, Password, IsAdmin, IsActive)
	End Function
	Public Function AddUser(ByVal BridgeParams As DbBridgeConnectionParams, ByVal ClientID As Integer, ByVal FirstName As String, ByVal MiddleName As String, ByVal LastName As String, ByVal Suffix As String, ByVal Salutation As String, ByVal Email As String, ByVal UserName As String, ByVal Password As String, ByVal IsAdmin As Boolean, ByVal IsActive As Boolean) As PFDataResponse
		Return AddUser(Nothing, BridgeParams, ClientID, FirstName, MiddleName, LastName, Suffix, Salutation, Email, UserName, Password, IsAdmin, IsActive)
	End Function
	Private Function AddUser(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal ClientID As Integer, ByVal FirstName As String, ByVal MiddleName As String, ByVal LastName As String, ByVal Suffix As String, ByVal Salutation As String, ByVal Email As String, ByVal UserName As String, ByVal Password As String, ByVal IsAdmin As Boolean, ByVal IsActive As Boolean) As PFDataResponse

		Dim DT As DataTable
		Dim SQL As String
		Dim DAL As DataProvider
		Dim ProcessedResponse As New PFDataResponse

		' Make sure we don't already have a User with this UserName
		DT = GetUserForClientAndUserName(ConnectionString, BridgeParams, ClientID, UserName)
		' A duplicate name returns at once with ReturnCode -1 and no insert, which lets the caller
		' tell it apart from a failed insert, reported as -2.
		If DT.Rows.Count > 0 Then
			ProcessedResponse.ReturnCode = -1
			ProcessedResponse.ReturnDataAsInteger = -1
			ProcessedResponse.ErrorMessage = "The UserName '" & UserName & "' already exists."

			Return ProcessedResponse

		End If

		' The insert has no column list, so the values must follow the [User] table's column
		' order. The password reaches the table only as the SHA2_256 hash computed by HASHBYTES,
		' and the trailing SELECT @@IDENTITY returns the new row's ID in the same batch.
		SQL = "insert into [User] values (" & ClientID.ToString & ", '" & SqlText(FirstName) & "', '" & SqlText(MiddleName) & "', '" & SqlText(LastName) & "', '" & SqlText(Suffix) & "', '" & SqlText(Salutation) & "', '" & SqlText(Email) & "', '" & SqlText(UserName) & "', HASHBYTES('SHA2_256', '" & SqlText(Password) & "'), " & If(IsAdmin, "1", "0") & ", " & If(IsActive, "1", "0") & ") " & _
						"SELECT @@IDENTITY "

		DAL = New DataProvider
		DT = DAL.GetDataTable(ConnectionString, BridgeParams, SQL)

		' Make sure we get an ID back (i.e. we did the insert)
		If IsNumeric(DT(0)(0)) Then
			ProcessedResponse.ReturnCode = 0
			' @@IDENTITY comes back as a numeric value, so Int drops any fraction before CInt
			' converts it; a returned 42 becomes ReturnDataAsInteger 42.
			ProcessedResponse.ReturnDataAsInteger = CInt(Int(DT(0)(0)))
		Else
			ProcessedResponse.ReturnCode = -2
			ProcessedResponse.ReturnDataAsInteger = -1
			ProcessedResponse.ErrorMessage = "Error creating User in database."
		End If

		Return ProcessedResponse

	End Function
#End Region


#Region "Support Functions"
	''' <summary>
	''' Doubles each single quote so the value can sit inside a quoted SQL string literal; for
	''' example, it's becomes it''s.
	''' </summary>
	Private Function SqlText(ByVal Value As String) As String
		Return Replace(Value, "'", "''")
	End Function
#End Region


End Class
