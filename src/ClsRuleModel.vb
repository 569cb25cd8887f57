' An item of rules.json: a reply to messages whose text matches RuleKeyword by Operand
' ("=", "Like", "Start with", "End with", "Contains").
Public Class ClsRuleModel
    Public Property RuleStatus As Boolean
    Public Property Operand As String
    Public Property RuleKeyword As String
    Public Property RuleMessage As String
    Public Property Attachment As List(Of ClsAttachment)
End Class
