' Holds one violation code record, linking it by ID to its group, category, letter template and
' charge type, with letterTemplate able to carry the linked Letters record.
Imports Newtonsoft.Json

Public Class ViolationCodes
    Public Property ViolationCodeID As Integer

    Public Property ViolationCodeGroupID As Integer

    Public Property Code As String

    Public Property ViolationCategoryID As Integer

    Public Property Description As String

    Public Property ResolveAction As String

    Public Property CCRReference As String

    Public Property LetterTemplateID As Integer

    Public Property letterTemplate As Letters

    Public Property ChargeTypeID As Integer

End Class
