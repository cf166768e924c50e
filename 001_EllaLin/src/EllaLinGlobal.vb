''' <summary>
''' What every form of the program shares: the settings of the service it talks to, and the
''' signed-in user.
''' </summary>
Public Module EllaLinGlobal

    Public PFSecurity As New CaldezoSecurity

    Public Class PFSettings

        ''' <summary>
        ''' The Rent Manager REST service the program works against.
        ''' </summary>
        Public Shared ReadOnly Property RentManagerRestURL As String
            Get
                Return My.Settings.RentManagerRestURL
            End Get
        End Property

        ''' <summary>
        ''' The location signed in to; it starts from the one saved when the main window last closed.
        ''' </summary>
        Public Shared Property RentManagerLocation As Integer = My.Settings.LastLocationID

        Public Class Constants
            Public Const APIResultSuccess As String = "Success"
            Public Const APIResultFailure As String = "Failure"
        End Class

    End Class

End Module
