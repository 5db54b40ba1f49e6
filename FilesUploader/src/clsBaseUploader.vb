''' <summary>
''' Base of the uploaders: keeps the upload definition set and the credential; the properties
''' read and write the fields of the set.
''' </summary>
Public MustInherit Class clsBaseUploader
    Implements IUploader

    ''' <summary>
    ''' Every property except ErrorCode reads or writes through this field, so it has to be
    ''' assigned, through UploadDefinitionSet or by a derived class, before any of them is used;
    ''' while it is Nothing they throw NullReferenceException.
    ''' </summary>
    Protected m_objUploadDefinitionSet As UploadDefinitionSet
    ''' <summary>
    ''' The CredentialUserName and CredentialPassword properties write to the definition set, not to
    ''' this field, so setting them does not change it.
    ''' </summary>
    Protected m_objCredential As System.Net.NetworkCredential
    ''' <summary>
    ''' The base class never assigns this field, so ErrorCode returns the enum's zero value until a
    ''' derived class sets it.
    ''' </summary>
    Protected m_enumErrorCode As UploaderErrorsCodes

    Public ReadOnly Property ErrorCode() As UploaderErrorsCodes Implements IUploader.ErrorCode
        Get
            Return m_enumErrorCode
        End Get
    End Property

    Public Property Domain() As String Implements IUploader.Domain
        Get
            Return m_objUploadDefinitionSet.Domain
        End Get
        Set(ByVal value As String)
            m_objUploadDefinitionSet.Domain = value
        End Set
    End Property

    ''' <summary>
    ''' The port is kept as a String and passed through unchanged; any parsing is left to the
    ''' derived class that uses it.
    ''' </summary>
    Public Property DomainPortNumber() As String Implements IUploader.DomainPortNumber
        Get
            Return m_objUploadDefinitionSet.DomainPortNumber
        End Get
        Set(ByVal value As String)
            m_objUploadDefinitionSet.DomainPortNumber = value
        End Set
    End Property

    Public Property CredentialUserName() As String Implements IUploader.CredentialUserName
        Get
            Return m_objUploadDefinitionSet.CredentialUserName
        End Get
        Set(ByVal value As String)
            m_objUploadDefinitionSet.CredentialUserName = value
        End Set
    End Property

    Public Property CredentialPassword() As String Implements IUploader.CredentialPassword
        Get
            Return m_objUploadDefinitionSet.CredentialPassword
        End Get
        Set(ByVal value As String)
            m_objUploadDefinitionSet.CredentialPassword = value
        End Set
    End Property

    Public Property UploadedFilePath() As String Implements IUploader.UploadedFilePath
        Get
            Return m_objUploadDefinitionSet.UploadedFilePath
        End Get
        Set(ByVal value As String)
            m_objUploadDefinitionSet.UploadedFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' List is a reference type, so the getter hands out the set's own list, and adding an address
    ''' to it changes the set directly.
    ''' </summary>
    Public Property MailTargetAddress() As List(Of String) Implements IUploader.MailTargetAddress
        Get
            Return m_objUploadDefinitionSet.MailTargetAddress
        End Get
        Set(ByVal value As List(Of String))
            m_objUploadDefinitionSet.MailTargetAddress = value
        End Set
    End Property

    Public Property MailSubject() As String Implements IUploader.MailSubject
        Get
            Return m_objUploadDefinitionSet.MailSubject
        End Get
        Set(ByVal value As String)
            m_objUploadDefinitionSet.MailSubject = value
        End Set
    End Property

    Public Property MailSenderName() As String Implements IUploader.MailSenderName
        Get
            Return m_objUploadDefinitionSet.MailSenderName
        End Get
        Set(ByVal value As String)
            m_objUploadDefinitionSet.MailSenderName = value
        End Set
    End Property

    Public Property MailBody() As String Implements IUploader.MailBody
        Get
            Return m_objUploadDefinitionSet.MailBody
        End Get
        Set(ByVal value As String)
            m_objUploadDefinitionSet.MailBody = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the set switches every pass-through property above to the new set's fields at
    ''' once, because none of them keep a value of their own.
    ''' </summary>
    Public Property UploadDefinitionSet() As UploadDefinitionSet Implements IUploader.UploadDefinitionSet
        Get
            Return m_objUploadDefinitionSet
        End Get
        Set(ByVal value As UploadDefinitionSet)
            m_objUploadDefinitionSet = value
        End Set
    End Property

    ''' <summary>
    ''' The parameterless overload has no input of its own, so it can only work from the state held
    ''' in this class.
    ''' </summary>
    Public MustOverride Function UploadFile() As Boolean Implements IUploader.UploadFile
    Public MustOverride Function UploadFile(ByVal UploadDefinitionSet As UploadDefinitionSet) As Boolean Implements IUploader.UploadFile
    ''' <summary>
    ''' The last three parameters are optional and default to empty strings, so callers can leave
    ''' out the sender name, subject and body.
    ''' </summary>
    Public MustOverride Function UploadFile(ByVal Domain As String, ByVal DomainPortNumber As String, ByVal TargetDomainDirectory As String, _
                        ByVal FarmName As String, ByVal CredentialUserName As String, ByVal CredentialPassword As String, _
                        ByVal UploadedFilePath As String, ByVal TargetMailAddress As String, Optional ByVal MailSenderName As String = "", _
                        Optional ByVal MailSubject As String = "", Optional ByVal MailBody As String = "") As Boolean Implements IUploader.UploadFile
    ''' <summary>
    ''' Attachments and recipients are passed as lists, so one call can send several files to
    ''' several addresses.
    ''' </summary>
    Public MustOverride Function SendMail(ByVal FarmName As String, ByVal AttachmentFilesPath As List(Of String), ByVal TargetMailAddresses As List(Of String), ByVal MailSenderName As String, _
                        ByVal MailSubject As String, ByVal MailBody As String) As Boolean Implements IUploader.SendMail
End Class
