' Holds request and record models plus small data helpers. AddressImport flattens its mail
' settings and the first recipient into form fields, then posts them with a document to the
' "/SendMailAddressImport" endpoint and returns a PFDataResponse that is filled from the API
' reply. AspNetUsers builds SQL text for the security.AspNetUsers table, adding joins and filters
' from flags, and hands it to DataProvider through either a connection string or bridge
' parameters. Address formats its parts into one multi-line string.
Imports System.Collections.Specialized
Imports System.Data.OleDb
Imports System.Net.Http
Imports System.Web

Public Class AddressImport
    Public Class Recipient
        Public Property externalRecipientID As String
        Public Property costCode As String
        Public Property firstName As String
        Public Property lastName As String
        Public Property street As String
        Public Property city As String
        Public Property state As String
        Public Property zip As String
        ''' <summary>
        ''' Nested model for the return address; SendMail reads each of its fields, so it must be
        ''' set on the first recipient.
        ''' </summary>
        Public Property returnAddress As returnAddressModel
        Public Class returnAddressModel
            Public Property name As String
            Public Property street1 As String
            Public Property street2 As String
            Public Property city As String
            Public Property state As String
            Public Property zip As String
        End Class
    End Class
    Public Property document As String
    Public Property documentClass As Integer
    Public Property mailClass As Integer
    Public Property printOption As Integer
    Public Property color As Integer
    Public Property paperType As Integer
    Public Property productionTime As Integer
    Public Property layout As Integer
    Public Property envelope As Integer
    Public Property includeEnclosure As Boolean
    Public Property enclosure As Integer
    Public Property includeConfirmationOfMailing As Boolean
    Public Property notificationEmailAddress As String

    Public Property recipients As List(Of Recipient)
    ''' <summary>
    ''' Reads every value from the AddressImport argument, not from the instance it is called on.
    ''' Only recipients(0) is turned into form fields; later recipients and documentClass are not
    ''' sent. The list needs at least one entry with a non-Nothing returnAddress, or building the
    ''' collection throws before any request is made.
    ''' </summary>
    Public Function SendMail(RestURL As String, APIToken As String, AddressImport As AddressImport) As PFDataResponse
        Dim C As New PFDataResponse
        Dim API As New LanviViaAPIHelper
        Dim Postfix As String = "/SendMailAddressImport"
        ' Numbers and Booleans are turned into text with ToString, so includeEnclosure = True is
        ' sent as "True" and mailClass = 2 as "2".
        Dim Parms As New NameValueCollection From {
            {"MailClass", AddressImport.mailClass.ToString},
            {"NotificationEmailAddress", AddressImport.notificationEmailAddress},
            {"PrintOption", AddressImport.printOption.ToString},
            {"Color", AddressImport.color.ToString},
            {"PaperType", AddressImport.paperType.ToString},
            {"ProductionTime", AddressImport.productionTime.ToString},
            {"IncludeEnclosure", AddressImport.includeEnclosure.ToString},
            {"Layout", AddressImport.layout.ToString},
            {"Envelope", AddressImport.envelope.ToString},
            {"Enclosure", AddressImport.enclosure.ToString},
            {"IncludeConfirmationOfMailing", AddressImport.includeConfirmationOfMailing.ToString},
            {"Recipients[0].street", AddressImport.recipients(0).street},
            {"Recipients[0].city", AddressImport.recipients(0).city},
            {"Recipients[0].state", AddressImport.recipients(0).state},
            {"Recipients[0].zip", AddressImport.recipients(0).zip},
            {"Recipients[0].firstName", AddressImport.recipients(0).firstName},
            {"Recipients[0].lastName", AddressImport.recipients(0).lastName},
            {"Recipients[0].externalRecipientID", AddressImport.recipients(0).externalRecipientID},
            {"Recipients[0].costCode", AddressImport.recipients(0).costCode},
            {"Recipients[0].returnAddress.name", AddressImport.recipients(0).returnAddress.name},
            {"Recipients[0].returnAddress.street1", AddressImport.recipients(0).returnAddress.street1},
            {"Recipients[0].returnAddress.street2", AddressImport.recipients(0).returnAddress.street2},
            {"Recipients[0].returnAddress.city", AddressImport.recipients(0).returnAddress.city},
            {"Recipients[0].returnAddress.state", AddressImport.recipients(0).returnAddress.state},
            {"Recipients[0].returnAddress.zip", AddressImport.recipients(0).returnAddress.zip}
        }
        ' The document is passed separately from the form fields, so the request carries both the
        ' file content and the fields.
        Dim Response As RMAPIResponse = API.PostFormDataAndFile(RestURL, APIToken, Postfix, AddressImport.document, Parms)

        ' The response object is returned as is once ProcessRMAPIError has recorded the outcome in
        ' it, whether the call succeeded or failed.
        C.ProcessRMAPIError(Response, False)

        Return C
    End Function
End Class

Public Class AspNetUsers
    Public Function GetUsers(ConnectionString As String, Parms As GetUsersParms) As DataTable
        Return GetUsers(ConnectionString, Nothing, Parms)
    End Function
    Public Function GetUsers(BridgeParams As DbBridgeConnectionParams, Parms As GetUsersParms) As DataTable
        Return GetUsers(Nothing, BridgeParams, Parms)
    End Function
    ''' <summary>
    ''' Receives exactly one of ConnectionString or BridgeParams from the public overloads, with the
    ''' other set to Nothing, and passes both on to DataProvider.
    ''' </summary>
    Private Function GetUsers(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, Parms As GetUsersParms) As DataTable
        Dim DP As New DataProvider
        Dim SQL As String
        Dim ClientWhereClause As String = String.Empty
        If Parms.ClientIDs IsNot Nothing AndAlso Parms.ClientIDs.Count > 0 Then
            ' IDs are integers joined by commas, so ClientIDs {3, 7} give " and U.ClientID in
            ' (3,7) ". A Nothing or empty list adds no filter, so all users are returned.
            ClientWhereClause = String.Format(" and U.ClientID in ({0}) ", String.Join(",", Parms.ClientIDs.Select(Function(x) x.ToString).ToArray))
        End If
        Dim RoleJoin As String = String.Empty
        Dim RoleField As String = String.Empty
        If Parms.IncludeRoles Then
            ' Inner joins drop users who have no role and return one row for each role a user
            ' holds. The same user can therefore appear more than once.
            RoleJoin = "
                inner join security.AspNetUserRoles UR on U.ID = UR.UserID
                inner join security.AspNetRoles R on R.ID = UR.RoleID
                "
            RoleField = ", UR.RoleID, R.Name as RoleName"
        End If
        Dim ClientJoin As String = String.Empty
        Dim ClientField As String = String.Empty
        If Parms.IncludeClients Then
            ' Inner joins also drop users whose ClientID has no matching Client or Company row.
            ClientJoin = "
                inner join Client C on U.ClientID = C.ClientID
                inner join Company CO on C.CompanyID = CO.CompanyID
                "
            ClientField = ", C.ClientID, CO.CompanyName, C.IsIntegrationPartner "
        End If
        ' Placeholders are filled in this order: {0} role columns, {1} client columns, {2} role
        ' joins, {3} client joins, {4} client filter. "Where 1 = 1" lets the optional filter
        ' always start with "and".
        SQL = String.Format("
            Select U.UserName, U.ID, U.ClientID, U.Email, U.EmailConfirmed, U.PhoneNumber, U.PhoneNumberConfirmed, 
            U.PreferredLocationID, U.Disabled, U.MustChangePassword, U.TwoFactorEnabled, U.LockoutEnd, U.LockOutEnabled, 
            U.AccessFailedCount {0} {1}
        From security.AspNetUsers U 
        {2}
        {3}
        Where 1 = 1 
        {4}
        ", RoleField, ClientField, RoleJoin, ClientJoin, ClientWhereClause)

        Return DP.GetDataTable(ConnectionString, BridgeParams, SQL)
    End Function
    Public Function EditClient(ConnectionString As String, UserID As String, ClientID As Integer, PreferredLocationID As Integer) As Integer
        Return EditClient(ConnectionString, Nothing, UserID, ClientID, PreferredLocationID)
    End Function
    Public Function EditClient(BridgeParams As DbBridgeConnectionParams, UserID As String, ClientID As Integer, PreferredLocationID As Integer) As Integer
        Return EditClient(Nothing, BridgeParams, UserID, ClientID, PreferredLocationID)
    End Function
    ''' <summary>
    ''' Builds a single UPDATE statement. The integers are written directly into it, and each single
    ''' quote in UserID is doubled so the ID stays inside its quoted literal. The return value is
    ''' whatever ExecuteSQLStatement reports.
    ''' </summary>
    Private Function EditClient(ConnectionString As String, BridgeParams As DbBridgeConnectionParams, UserID As String, ClientID As Integer, PreferredLocationID As Integer) As Integer
        Dim DP As New DataProvider
        Dim SQL = "update security.AspNetUsers set ClientID = " & ClientID.ToString & ", PreferredLocationID = " & PreferredLocationID.ToString & " where ID = '" & UserID.ToString.Replace("'", "''") & "' "
        Return DP.ExecuteSQLStatement(ConnectionString, BridgeParams, SQL)
    End Function
    ''' <summary>
    ''' Options for GetUsers. Leaving all three unset gives the base user columns for every user.
    ''' </summary>
    Public Class GetUsersParms
        Public Property ClientIDs As List(Of Integer)
        Public Property IncludeRoles As Boolean
        Public Property IncludeClients As Boolean
    End Class
End Class

Public Class Allocation
    Public Property AllocationID As Integer
    Public Property PaymentID As Integer
    Public Property ChargeID As Integer
    Public Property PropertyID As Integer
    Public Property AppliedCreditID As Integer
    Public Property Amount As Decimal
    Public Property AllocationType As String
    ''' <summary>
    ''' Holds the related Charge object next to the ChargeID number. Nothing in this class keeps the
    ''' two in step.
    ''' </summary>
    Public Property Charge As Charge
End Class

Public Class Address
    Public Property AddressID As Integer
    Public Property AddressTypeID As Integer
    Public Property Address As String
    Public Property Street As String
    Public Property City As String
    Public Property State As String
    Public Property PostalCode As String
    Public Property IsPrimary As Boolean

    ''' <summary>
    ''' Street is followed by CR LF, City by ", " and State by " ", but only when that part is
    ''' non-empty. For example, "1 Main", "Springfield", "IL", "62701" gives "1 Main" on one line
    ''' and "Springfield, IL 62701" on the next. With City = "" it gives "IL 62701" without a comma.
    ''' The first three arguments must not be Nothing, because .Length is read on each of them.
    ''' </summary>
    Public Shared Function FormatAdressField(Street As String, City As String, State As String, PostalCode As String) As String
        Return Street & (If(Street.Length > 0, Chr(13) & Chr(10), String.Empty)) & City + (If(City.Length > 0, ", ", String.Empty)) & State + (If(State.Length > 0, " ", String.Empty)) & PostalCode
    End Function
End Class
