''' <summary>
''' One recipient of a merged letter. LetterRecipientID is the account the letter is merged for;
''' the name and address fields are the mailing address.
''' </summary>
Public Class LetterRecipients
    Public Property LetterRecipientID As Integer
    Public Property FirstName As String
    Public Property LastName As String
    Public Property Street As String
    Public Property City As String
    Public Property State As String
    Public Property ZIP As String
End Class
