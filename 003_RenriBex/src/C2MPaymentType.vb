' Reads payment types from the C2MPaymentType table, either one by ID or all of them, returning
' only ID and name columns. Both queries offer a connection-string overload and a
' DbBridgeConnectionParams overload. These forward to a private method with Nothing in the slot
' they do not use. That method builds the SQL and returns DataProvider.GetDataTable's result.
Imports RenriBex.DataGeneral.DbBridge

Public Class C2MPaymentType
    Public Function GetPaymentType(ByVal ConnectionString As String, ByVal PaymentTypeID As Integer) As DataTable
        Return GetPaymentType(ConnectionString, Nothing, PaymentTypeID)

    End Function

    Public Function GetPaymentType(ByVal BridgeParams As DbBridgeConnectionParams, ByVal PaymentTypeID As Integer) As DataTable

        Return GetPaymentType(Nothing, BridgeParams, PaymentTypeID)

    End Function

    ''' <summary>
    ''' Filters on C2MPaymentTypeID, so an ID with no matching row gives an empty result set. The
    ''' Integer ID enters the SQL as digits only.
    ''' </summary>
    Private Function GetPaymentType(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams, ByVal PaymentTypeID As Integer) As DataTable

        Dim myProvider As New DataProvider
        Dim sql As String = "SELECT PT.C2MPaymentTypeID, PT.C2MPaymentTypeName From C2MPaymentType PT " _
                            & "where PT.C2MPaymentTypeID = " & PaymentTypeID.ToString() & " "

        Return myProvider.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

    Public Function GetPaymentTypes(ByVal ConnectionString As String) As DataTable
        Return GetPaymentTypes(ConnectionString, Nothing)

    End Function

    Public Function GetPaymentTypes(ByVal BridgeParams As DbBridgeConnectionParams) As DataTable

        Return GetPaymentTypes(Nothing, BridgeParams)

    End Function

    Private Function GetPaymentTypes(ByVal ConnectionString As String, ByVal BridgeParams As DbBridgeConnectionParams) As DataTable

        Dim myProvider As New DataProvider
        Dim sql As String = "SELECT PT.C2MPaymentTypeID, PT.C2MPaymentTypeName From C2MPaymentType PT "

        Return myProvider.GetDataTable(ConnectionString, BridgeParams, sql)

    End Function

End Class
