''' <summary>
''' Data holder for one eviction workflow stage, with its workflow and letter template IDs.
''' </summary>
Public Class EvictionWorkflowStage
#Region "Internal Properties"
    Public Property EvictionWorkflowStageID As Int32
    Public Property EvictionWorkflowID As Int32
    Public Property Name As String
    Public Property LetterTemplateID As Int32
#End Region

#Region "External Properties"

#End Region
End Class
