Public Class Service
    ''' <summary>
    ''' Returns "" on success and "mail mislukt" on any send failure. Malformed addresses throw
    ''' from MailAddress, before the Try.
    ''' </summary>
    Public Shared Function SendMailByTalraLio(ByVal aFromEmailAddress As String, ByVal aToEmailAddress As String, ByVal aMessage As String, ByVal aSubject As String) As String
        Dim fromAddress, toAddress As System.Net.Mail.MailAddress
        Dim message As System.Net.Mail.MailMessage
        Dim client As New System.Net.Mail.SmtpClient
        client.Host = "smtprelay.example"
        toAddress = New System.Net.Mail.MailAddress(aToEmailAddress)
        fromAddress = New System.Net.Mail.MailAddress(aFromEmailAddress)
        message = New System.Net.Mail.MailMessage(fromAddress, toAddress)
        message.Body = aMessage
        message.Subject = aSubject
        Try
            client.Send(message)
        Catch ex As Exception
            Return "mail mislukt"
        Finally
            message.Dispose()
            client.Dispose()
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' "&amp;" is replaced first so the entities added later are not escaped again:
    ''' "&lt;a&amp;b" becomes "&amp;lt;a&amp;amp;b". Leading spaces are trimmed, trailing spaces
    ''' are kept.
    ''' </summary>
    Public Shared Function StringForXML(ByRef aString As String) As String
        Return aString.Replace("&", "&amp;").Replace("'", "&apos;").TrimStart(" "c).Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
    End Function

    ''' <summary>
    ''' Decrypts the section when it is protected and encrypts it with DPAPI otherwise, then
    ''' saves the file. DPAPI output can only be decrypted on the machine that made it. Returns
    ''' False on any failure.
    ''' </summary>
    Public Shared Function ToggleConfigEncryption(ByVal exePath As String) As Boolean
        Try
            Dim config As System.Configuration.Configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(exePath)
            Dim section As System.Configuration.ConnectionStringsSection = CType(config.GetSection("connectionStrings"), System.Configuration.ConnectionStringsSection)
            If section.SectionInformation.IsProtected Then
                section.SectionInformation.UnprotectSection()
            Else
                section.SectionInformation.ProtectSection("DataProtectionConfigurationProvider")
            End If
            config.Save()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
End Class
