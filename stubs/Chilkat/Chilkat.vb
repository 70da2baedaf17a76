' Stand-in for the Chilkat .NET component (Ftp2, MailMan, Email), which no package registry serves.
' FTP goes over FtpWebRequest, mail over System.Net.Mail and the POP3 login over a plain socket.
' UnlockComponent is the component's licence check and refuses every code: while it refuses, every
' other call fails (False, -1 or Nothing) and LastErrorText says why. Only a test's own call opens
' it, through Licence.Granted, which no program code sets.
Imports System.Net

Namespace Chilkat
    Public NotInheritable Class Licence
        Public Shared Granted As Boolean = False
    End Class

    Public MustInherit Class LicensedComponent
        Private Unlocked As Boolean

        Public Property LastErrorText As String = ""

        Public Function UnlockComponent(ByVal unlockCode As String) As Boolean
            Unlocked = Licence.Granted
            If Not Unlocked Then LastErrorText = "UnlockComponent: the unlock code was refused, this component is not licensed."
            Return Unlocked
        End Function

        Protected Function Licensed() As Boolean
            If Not Unlocked Then LastErrorText = "The component is locked: UnlockComponent has not succeeded."
            Return Unlocked
        End Function

        Protected Function Fail(ByVal ex As Exception) As Boolean
            LastErrorText = ex.Message
            Return False
        End Function
    End Class

    Public Class Ftp2
        Inherits LicensedComponent

        Public Property Hostname As String = ""
        Public Property Username As String = ""
        Public Property Password As String = ""
        Public Property Port As Integer = 21
        Public Property Passive As Boolean = True
        ''' <summary>
        ''' PassiveUseHostAddr and UseEpsv are stored but never read here, whereas the real Ftp2
        ''' applies them when it opens passive data connections; only Passive reaches FtpWebRequest.
        ''' </summary>
        Public Property PassiveUseHostAddr As Boolean
        Public Property UseEpsv As Boolean
        Private RemoteDir As String = ""
        Private Pattern As String = "*"
        Private Listing As List(Of String)

        ''' <summary>
        ''' Setting the pattern drops the listing; the next NumFilesAndDirs reads the remote
        ''' directory once, and that listing stays while files are fetched and deleted.
        ''' </summary>
        Public Property ListPattern As String
            Get
                Return Pattern
            End Get
            Set(ByVal value As String)
                Pattern = value
                Listing = Nothing
            End Set
        End Property

        Private Function Request(ByVal remoteName As String, ByVal method As String) As FtpWebRequest
            Dim req As FtpWebRequest = CType(WebRequest.Create("ftp://" & Hostname & ":" & Port & "/" & RemoteDir & remoteName), FtpWebRequest)
            req.Credentials = New NetworkCredential(Username, Password)
            req.UsePassive = Passive
            req.UseBinary = True
            req.KeepAlive = False
            req.Method = method
            Return req
        End Function

        Private Function Names(ByVal remoteDirectory As String) As List(Of String)
            Using resp = Request(remoteDirectory, WebRequestMethods.Ftp.ListDirectory).GetResponse(), reader As New IO.StreamReader(resp.GetResponseStream())
                Return reader.ReadToEnd().Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(n) n.Substring(n.LastIndexOf("/"c) + 1)).ToList()
            End Using
        End Function

        Private Function Transfer(ByVal remoteName As String, ByVal method As String, Optional ByVal upload As String = Nothing, Optional ByVal download As String = Nothing) As Boolean
            If Not Licensed() Then Return False
            Try
                Dim req As FtpWebRequest = Request(remoteName, method)
                If upload IsNot Nothing Then
                    Using source = IO.File.OpenRead(upload), target = req.GetRequestStream()
                        source.CopyTo(target)
                    End Using
                End If
                Using resp = req.GetResponse()
                    If download IsNot Nothing Then
                        Using source = resp.GetResponseStream(), target = IO.File.Create(download)
                            source.CopyTo(target)
                        End Using
                    End If
                End Using
                Return True
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        ''' <summary>
        ''' No session is opened here: Connect only lists the root, and with KeepAlive off every
        ''' FtpWebRequest logs in on its own connection. The real Ftp2 instead holds one control
        ''' connection from Connect to Disconnect.
        ''' </summary>
        Public Function Connect() As Boolean
            RemoteDir = ""
            Return ChangeRemoteDir("")
        End Function

        Public Function ChangeRemoteDir(ByVal remoteDirectory As String) As Boolean
            If Not Licensed() Then Return False
            Dim target As String = If(remoteDirectory = "", "", remoteDirectory & "/")
            Try
                Names(target)
                RemoteDir &= target
                Listing = Nothing
                Return True
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Public ReadOnly Property NumFilesAndDirs As Integer
            Get
                If Listing Is Nothing Then
                    Listing = New List(Of String)
                    If Licensed() Then
                        Try
                            Listing = Names("").Where(Function(n) n Like Pattern).ToList()
                        Catch ex As Exception
                            Fail(ex)
                        End Try
                    End If
                End If
                Return Listing.Count
            End Get
        End Property

        Public Function GetFilename(ByVal index As Integer) As String
            If index < 0 OrElse index >= NumFilesAndDirs Then Return Nothing
            Return Listing(index)
        End Function

        Public Function PutFile(ByVal localPath As String, ByVal remoteName As String) As Boolean
            Return Transfer(remoteName, WebRequestMethods.Ftp.UploadFile, upload:=localPath)
        End Function

        Public Function GetFile(ByVal remoteName As String, ByVal localPath As String) As Boolean
            Return Transfer(remoteName, WebRequestMethods.Ftp.DownloadFile, download:=localPath)
        End Function

        Public Function DeleteRemoteFile(ByVal remoteName As String) As Boolean
            Return Transfer(remoteName, WebRequestMethods.Ftp.DeleteFile)
        End Function

        ''' <summary>
        ''' Only forgets the remote directory, since there is no held connection to close.
        ''' </summary>
        Public Function Disconnect() As Boolean
            RemoteDir = ""
            Return True
        End Function
    End Class

    Public Class MailMan
        Inherits LicensedComponent

        ''' <summary>
        ''' Stored only: this stub raises no events, unlike the real MailMan when EnableEvents is
        ''' set.
        ''' </summary>
        Public Property EnableEvents As Boolean
        Public Property SmtpHost As String = ""
        Public Property SmtpUsername As String = ""
        Public Property SmtpPassword As String = ""
        Public Property SmtpPort As Integer = 25
        ''' <summary>
        ''' SmtpAuthMethod is never read. SendEmail sends credentials only when both SmtpUsername
        ''' and SmtpPassword are non-empty, and otherwise sends without logging in.
        ''' </summary>
        Public Property SmtpAuthMethod As String = ""
        Public Property MailHost As String = ""
        Public Property PopUsername As String = ""
        Public Property PopPassword As String = ""
        Public Property MailPort As Integer = 110

        ''' <summary>
        ''' Logs in to the POP3 server and returns the number of waiting messages, or -1.
        ''' </summary>
        Public Function CheckMail() As Integer
            If Not Licensed() Then Return -1
            Try
                Using client As New Sockets.TcpClient(MailHost, MailPort)
                    Dim reader As New IO.StreamReader(client.GetStream())
                    Dim writer As New IO.StreamWriter(client.GetStream()) With {.NewLine = vbCrLf, .AutoFlush = True}
                    Dim answer = Function(command As String) As String
                                     If command IsNot Nothing Then writer.WriteLine(command)
                                     Dim line As String = reader.ReadLine()
                                     If line Is Nothing OrElse Not line.StartsWith("+OK") Then Throw New IO.IOException("POP3: " & line)
                                     Return line
                                 End Function
                    answer(Nothing)
                    answer("USER " & PopUsername)
                    answer("PASS " & PopPassword)
                    Dim count As Integer = CInt(answer("STAT").Split(" "c)(1))
                    answer("QUIT")
                    Return count
                End Using
            Catch ex As Exception
                Fail(ex)
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Contacts no server and only reports the licence state, unlike the real MailMan, which
        ''' connects here. Each SendEmail opens its own SmtpClient, and CloseSmtpConnection always
        ''' returns True.
        ''' </summary>
        Public Function OpenSmtpConnection() As Boolean
            Return Licensed()
        End Function

        Public Function SendEmail(ByVal email As Email) As Boolean
            If Not Licensed() Then Return False
            Try
                Using client As New Mail.SmtpClient(SmtpHost, SmtpPort)
                    If SmtpUsername <> "" AndAlso SmtpPassword <> "" Then client.Credentials = New NetworkCredential(SmtpUsername, SmtpPassword)
                    client.Send(email.Message())
                End Using
                Return True
            Catch ex As Exception
                Return Fail(ex)
            End Try
        End Function

        Public Function CloseSmtpConnection() As Boolean
            Return True
        End Function
    End Class

    Public Class Email
        Private ReadOnly Mail As New Mail.MailMessage

        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property FromAddress As String = ""

        Public Sub AddTo(ByVal name As String, ByVal address As String)
            If address <> "" Then Mail.To.Add(New Mail.MailAddress(address, name))
        End Sub

        Public Sub AddCC(ByVal name As String, ByVal address As String)
            If address <> "" Then Mail.CC.Add(New Mail.MailAddress(address, name))
        End Sub

        Public Sub AddBcc(ByVal name As String, ByVal address As String)
            If address <> "" Then Mail.Bcc.Add(New Mail.MailAddress(address, name))
        End Sub

        Public Sub AddHeaderField(ByVal name As String, ByVal value As String)
            Mail.Headers.Add(name, value)
        End Sub

        Public Function AddFileAttachment(ByVal path As String) As Boolean
            If Not IO.File.Exists(path) Then Return False
            Mail.Attachments.Add(New Mail.Attachment(path))
            Return True
        End Function

        Friend Function Message() As Mail.MailMessage
            Mail.From = New Mail.MailAddress(FromAddress)
            Mail.Subject = Subject
            Mail.Body = Body
            Return Mail
        End Function
    End Class
End Namespace
