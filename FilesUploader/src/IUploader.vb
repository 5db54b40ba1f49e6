''' <summary>
''' Defines the contract for delivering a file to a destination, plus the data types it uses.
''' Connection, credential and mail settings are exposed as properties. UploadFile comes in three
''' forms: one using the current settings, one taking an UploadDefinitionSet bundle, and one taking
''' individual arguments. SendMail sends several attachments to several recipients.
''' UploaderErrorsCodes names the failure kinds reported through ErrorCode.
''' </summary>
Public Interface IUploader

    ReadOnly Property ErrorCode() As UploaderErrorsCodes
    Property Domain() As String
    ''' <summary>
    ''' The port is held as a string, so implementers convert it where a numeric port is required.
    ''' </summary>
    Property DomainPortNumber() As String
    Property CredentialUserName() As String
    Property CredentialPassword() As String
    Property UploadedFilePath() As String

    Property MailTargetAddress() As List(Of String)
    Property MailSubject() As String
    Property MailSenderName() As String
    Property MailBody() As String

    Property UploadDefinitionSet() As UploadDefinitionSet

    ''' <summary>
    ''' אם כל פרטי הקובץ מוגדרים 
    ''' ולקובץ נקודת הקצה
    ''' </summary>
    Function UploadFile() As Boolean
    Function UploadFile(ByVal UploadDefinitionSet As UploadDefinitionSet) As Boolean
    Function UploadFile(ByVal Domain As String, ByVal DomainPortNumber As String, ByVal TargetDomainDirectory As String, _
                        ByVal FarmName As String, ByVal CredentialUserName As String, ByVal CredentialPassword As String, _
                        ByVal UploadedFilePath As String, ByVal TargetMailAddress As String, Optional ByVal MailSenderName As String = "", _
                        Optional ByVal MailSubject As String = "", Optional ByVal MailBody As String = "") As Boolean
    Function SendMail(ByVal FarmName As String, ByVal AttachmentFilesPath As List(Of String), ByVal TargetMailAddresses As List(Of String), ByVal MailSenderName As String, _
                        ByVal MailSubject As String, ByVal MailBody As String) As Boolean
End Interface

''' <summary>
''' Being a structure, each assignment copies the fields, but the MailTargetAddress list is a
''' reference shared by all copies.
''' </summary>
Public Structure UploadDefinitionSet
    Dim Domain As String
    Dim DomainPortNumber As String
    Dim TargetDomainDirectory As String
    Dim FarmName As String
    Dim CredentialUserName As String
    Dim CredentialPassword As String
    Dim UploadedFilePath As String
    ''' <summary>
    ''' A list, so one definition can address several recipients, unlike the single-address
    ''' UploadFile overload.
    ''' </summary>
    Dim MailTargetAddress As List(Of String)
    Dim MailSubject As String
    Dim MailSenderName As String
    Dim MailBody As String
End Structure

Public Enum UploadMethods
    NONE
    EMAIL
    FTP
    BOTH
End Enum

Public Enum UploaderErrorsCodes
    InvalidCredential
    UploadedFileNotFound
    GeneralMailFailore
    GeneralFTPFailore
    TimeOut
End Enum
