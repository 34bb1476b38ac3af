' Holds webhook settings and last-sync state as plain strings, flags and batch size included, with
' no defaults, so every field reads Nothing until set.
Namespace Data.Master
    Public Class Webhook
        Public WebhookEnabled As String
        Public WebhookURL As String
        Public WebhookPassword As String
        Public WebhookEnableEncryption As String
        Public WebhookBatchsize As String
        Public WebhookLastSyncLogDate As String
        Public WebhookResponse As String
        Public WebhookType As String
        Public WebhookAPIKey As String
    End Class
End Namespace
