Namespace Data.Master
''' <summary>
''' Holds outgoing mail settings. Every member is a plain getter and setter with no validation, so
''' an unset Port reads 0 and unset text reads Nothing.
''' </summary>
Public Class MailDetails


    ''' <summary>
    ''' Backing field for email, named with a lowercase letter after the m prefix, so a search for
    ''' it must use this exact spelling.
    ''' </summary>
    Private memail As String
    ''' <summary>
    ''' Accepts any text, including Nothing or an empty string, and no address format is checked
    ''' here.
    ''' </summary>
    Public Property email() As String
        Get
            Return memail
        End Get
        Set(ByVal value As String)
            memail = value
        End Set
    End Property


    Private mSMTPHost As String
    Public Property SMTPHost() As String
        Get
            Return mSMTPHost
        End Get
        Set(ByVal value As String)
            mSMTPHost = value
        End Set
    End Property

    Private mPort As Integer
    Public Property Port() As Integer
        Get
            Return mPort
        End Get
        Set(ByVal value As Integer)
            mPort = value
        End Set
    End Property

    Private mEnableSSL As Boolean
    ''' <summary>
    ''' Reads False until set, and nothing in this class ties it to the Port value.
    ''' </summary>
    Public Property EnableSSL() As Boolean
        Get
            Return mEnableSSL
        End Get
        Set(ByVal value As Boolean)
            mEnableSSL = value
        End Set
    End Property

    ''' <summary>
    ''' Kept apart from email, so the class does not fall back to email when this is unset.
    ''' </summary>
    Private mSMTPUserName As String
    Public Property SMTPUserName() As String
        Get
            Return mSMTPUserName
        End Get
        Set(ByVal value As String)
            mSMTPUserName = value
        End Set
    End Property


    ''' <summary>
    ''' Returned exactly as assigned, with no encoding or trimming done by this class.
    ''' </summary>
    Private mSMTPPassword As String
    Public Property SMTPPassword() As String
        Get
            Return mSMTPPassword
        End Get
        Set(ByVal value As String)
            mSMTPPassword = value
        End Set
    End Property

End Class
End Namespace
