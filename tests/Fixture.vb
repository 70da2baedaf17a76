Imports System.IO
Imports Microsoft.Win32
Imports UglyToad.PdfPig.Writer

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the zalnodor database, the registry values the Database Host dialog
''' writes, the appliance stand-in's FTP folder, the SMTP server's mailbox and a data folder.
''' </summary>
Public Module Fixture
    ''' <summary>
    ''' Used both to open the test connections and as the password StoreDatabaseLogin writes, so the
    ''' service logs in with the same account as the tests.
    ''' </summary>
    Public Const DatabasePassword As String = "zalnodor"
    ''' <summary>
    ''' Local folder the tests treat as the appliance's FTP queue. Files the service uploads are
    ''' read back from here, and files put here by Drop are the ones it fetches; Reset deletes and
    ''' recreates it.
    ''' </summary>
    Public Const ApplianceQueue As String = "/var/lib/zalnodorfax-appliance/synergyfaxq/"
    ''' <summary>
    ''' Maildir of the SMTP server, taken from ZALNODOR_TEST_MAILDIR. New messages are read from its
    ''' new subfolder, and Reset skips the mailbox when the variable is unset.
    ''' </summary>
    Public ReadOnly MailFolder As String = Environment.GetEnvironmentVariable("ZALNODOR_TEST_MAILDIR")
    ''' <summary>
    ''' Ends in a slash so subpaths can be appended directly; Reset stores it in settings without
    ''' that slash.
    ''' </summary>
    Public ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "zalnodorfax-data") & "/"

    Private Function Command(ByVal sql As String, ByVal values() As Object) As MySqlCommand
        Dim cmd As New MySqlCommand(sql, New MySqlConnection("pooling=false; User=sm; Host=localhost; Port=3306; Database=zalnodor; Password=" & DatabasePassword))
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, values(i))
        Next
        cmd.Connection.Open()
        Return cmd
    End Function

    Public Sub Exec(ByVal sql As String, ByVal ParamArray values() As Object)
        Using cmd = Command(sql, values)
            cmd.ExecuteNonQuery()
            cmd.Connection.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row as the driver gives it, so callers convert with
    ''' CInt or compare against strings.
    ''' </summary>
    Public Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cmd = Command(sql, values)
            Scalar = cmd.ExecuteScalar()
            cmd.Connection.Close()
        End Using
    End Function

    ''' <summary>
    ''' Reads the first column of every row as a string, keeping row order; these statements take no
    ''' parameters.
    ''' </summary>
    Public Function Rows(ByVal sql As String) As List(Of String)
        Rows = New List(Of String)
        Using cmd = Command(sql, {}), reader = cmd.ExecuteReader()
            While reader.Read()
                Rows.Add(reader.GetString(0))
            End While
            cmd.Connection.Close()
        End Using
    End Function

    ''' <summary>
    ''' Puts back the seed rows, empties the queues, the appliance folder, the mailbox and the
    ''' data folder, and stores the database login as the Database Host dialog does.
    ''' </summary>
    Public Sub Reset()
        ' Empties every table a test writes rows into; firmdetails, smtpserver and settings are
        ' updated in place instead of being emptied.
        For Each table In {"hylafaxcommandqueue", "faxoutbox", "faxinbox", "matters", "transactiontypes", "transactions", "users", "hylafaxoutgoingports", "hylafaxportcsids"}
            Exec("delete from " & table)
        Next
        ' Gives the port settings and port CSIDs one row each with id 1, which the tests then
        ' change with updates that have no where clause.
        Exec("insert into hylafaxoutgoingports (id) values (1)")
        Exec("insert into hylafaxportcsids (id) values (1)")
        Exec("update firmdetails set faxappliancehost='127.0.0.1', faxapplianceportconfiguration='4 Port', documentdatingformat=1, serverbasedemailnotifications=1, sendattachmentwithnotifications=1")
        ' With an empty smtppassword, the Chilkat stub's SendEmail sends without credentials.
        Exec("update smtpserver set smtphost='127.0.0.1', smtpport=8025, smtpaddress='fax@localhost', smtppassword='', popbeforesend=0")
        ' Stored without the trailing slash; the start-up test expects the service to read it back
        ' with a backslash appended.
        Exec("update settings set rootdocspath=@p0", DataFolder.TrimEnd("/"c))
        For Each folder In {ApplianceQueue, DataFolder}
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Next
        ' Only files under new are removed, the folder Mails reads from; with no mailbox there is
        ' nothing to delete.
        For Each mail In If(MailFolder Is Nothing OrElse Not Directory.Exists(MailFolder & "/new"), {}, Directory.GetFiles(MailFolder & "/new"))
            File.Delete(mail)
        Next
        ' Recreated empty after the deletion above, including the two fax folders the service
        ' moves documents into.
        Directory.CreateDirectory(ApplianceQueue)
        Directory.CreateDirectory(DataFolder & "Fax/FaxInbox")
        Directory.CreateDirectory(DataFolder & "Fax/FaxOutbox")
        StoreDatabaseLogin("localhost")
    End Sub

    ''' <summary>
    ''' Deletes the whole key first, so passing Nothing leaves no stored login at all, which is how
    ''' a test makes the service fall back to its defaults. The username and password are stored in
    ''' base64, as base64Encode gives them.
    ''' </summary>
    Public Sub StoreDatabaseLogin(ByVal host As String)
        Registry.LocalMachine.DeleteSubKeyTree(RegistryLocalMachineSoftwarePath, False)
        If host Is Nothing Then Return
        WriteToRegistry(RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Hostname", host)
        WriteToRegistry(RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Port", "3306")
        WriteToRegistry(RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Username", base64Encode("sm"))
        WriteToRegistry(RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Password", base64Encode(DatabasePassword))
        ' Flushes the key so the values reach the registry store before the service reads them.
        Registry.LocalMachine.OpenSubKey(RegistryLocalMachineSoftwarePath).Flush()
    End Sub

    ''' <summary>
    ''' Gives Nothing when the key is missing, through the null-conditional call.
    ''' </summary>
    Public Function Stored(ByVal valueName As String) As String
        Return Registry.LocalMachine.OpenSubKey(RegistryLocalMachineSoftwarePath)?.GetValue(valueName)
    End Function

    ''' <summary>
    ''' Builds a letter-size PDF, 612 by 792 points, with one Helvetica line reading Page n on each
    ''' page, so page counts the service reads can be checked.
    ''' </summary>
    Public Sub MakePdf(ByVal fileName As String, ByVal pages As Integer)
        Using builder As New PdfDocumentBuilder()
            Dim font = builder.AddStandard14Font(UglyToad.PdfPig.Fonts.Standard14Fonts.Standard14Font.Helvetica)
            For i As Integer = 1 To pages
                builder.AddPage(612, 792).AddText("Page " & i, 12, New UglyToad.PdfPig.Core.PdfPoint(72, 700), font)
            Next
            File.WriteAllBytes(fileName, builder.Build())
        End Using
    End Sub

    ''' <summary>
    ''' Text of every page joined by line feeds, used to check what the service stamped on a PDF.
    ''' </summary>
    Public Function PdfText(ByVal fileName As String) As String
        Using document = UglyToad.PdfPig.PdfDocument.Open(fileName)
            Return String.Join(vbLf, document.GetPages().Select(Function(p) p.Text))
        End Using
    End Function

    Public Function QueuedFiles(ByVal pattern As String) As String()
        Return Directory.GetFiles(ApplianceQueue, pattern)
    End Function

    Public Function Mails() As String()
        If Not Directory.Exists(MailFolder & "/new") Then Return {}
        Return Directory.GetFiles(MailFolder & "/new").Select(Function(f) File.ReadAllText(f)).ToArray()
    End Function

    ''' <summary>
    ''' Polls the condition every 100 ms and returns True as soon as it holds, without sleeping if
    ''' it already holds. Past the deadline it returns False, so a 20-second wait makes about 200
    ''' checks.
    ''' </summary>
    Public Function Until(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 20) As Boolean
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > deadline Then Return False
            Threading.Thread.Sleep(100)
        Loop
        Return True
    End Function
End Module
