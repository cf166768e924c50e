''' <summary>
''' Helpers for string arrays and for delimited key/value text such as a=1;b=2. Pairs are separated
''' by semicolons and keys from values by equals signs unless other delimiters are given.
''' </summary>
Public Class StringHelper


    Public Function ElementExistsInArray(Array() As String, Element As String) As Boolean
        For Each StrElement As String In Array
            ' Returns at the first match; equality follows Option Compare, which is case-sensitive
            ' by default.
            If Element = StrElement Then Return True
        Next

        Return False
    End Function

    Public Const DefaultKeyValuePairDelimiter As String = ";"
    Public Const DefaultKeyValueDelimiter As String = "="
    Public Function GetValueForKey(FullString As String, Key As String, Optional KeyValuePairDelimiter As String = DefaultKeyValuePairDelimiter, Optional KeyValueDelimiter As String = DefaultKeyValueDelimiter) As String
        Dim KVPPairs As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim pos As Integer
        For Each KVP As String In FullString.Split(KeyValuePairDelimiter)
            pos = KVP.IndexOf(KeyValueDelimiter)
            ' pos > 0 skips empty pieces and pieces without a key. The value is everything after
            ' the first delimiter, so a=b=c maps a to b=c. A repeated key makes Add throw.
            If pos > 0 Then KVPPairs.Add(KVP.Substring(0, pos), KVP.Substring(pos + 1))
        Next
        If KVPPairs.ContainsKey(Key) Then
            Return KVPPairs(Key)
        Else
            Return String.Empty
        End If
    End Function
    Public Function GetStringForKeyValuePairs(KVPPairs As Dictionary(Of String, String), Optional KeyValuePairDelimiter As String = DefaultKeyValuePairDelimiter, Optional KeyValueDelimiter As String = DefaultKeyValueDelimiter) As String
        Dim output As String = String.Empty
        Dim KVP As KeyValuePair(Of String, String)
        For Each KVP In KVPPairs
            output &= KVP.Key & KeyValueDelimiter & KVP.Value & KeyValuePairDelimiter
        Next
        ' Removes the trailing pair delimiter; for example, a→1 and b→2 give a=1;b=2.
        If output.Length > 0 Then output = output.TrimEnd(KeyValuePairDelimiter)
        Return output
    End Function

End Class
