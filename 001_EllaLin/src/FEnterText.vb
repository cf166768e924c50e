''' <summary>
''' Dialog that asks for one line of text; the caller sets the title and reads TxText.
''' </summary>
Public Class FEnterText
End Class
