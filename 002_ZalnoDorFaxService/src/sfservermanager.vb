Imports System.Timers
Imports System.IO
Imports System.Globalization
Imports Chilkat
Imports MySql.Data.MySqlClient
Imports Aspose.Words
Imports O2S.Components
Imports System.Text.RegularExpressions
Imports System.Net

Partial Public Class sfServerManager
    ''' <summary>
    ''' Calls the base service constructor and then InitializeComponent. All real work starts later,
    ''' from OnStart and from the timer Elapsed handlers below.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' These billing values are shared between ProcessOutgoingConfirmation and
    ''' LoadAutoPostTransactionDetails. ProcessOutgoingConfirmation resets them,
    ''' LoadAutoPostTransactionDetails fills them from a transactiontypes row, and
    ''' ProcessOutgoingConfirmation then posts them. They are all strings; PubStr_Rate is turned
    ''' into a number with Val when the charge is computed.
    ''' </summary>
    Private PubStr_TransactionDescription As String = ""
    Private PubStr_Rate As String = ""
    Private PubStr_SelectedTransactionType As String = ""
    Private PubStr_SelectedBillingcode As String = ""
    ''' <summary>
    ''' Holds the Word document being converted in SendTheFaxOld. It is reassigned for each non-PDF
    ''' source file and keeps its last value between loop iterations.
    ''' </summary>
    Private mDocument As Aspose.Words.Document
    ''' <summary>
    ''' Despite the dt prefix, these hold yyyyMMddHHmmss text read from lastfaxin.dat and
    ''' lastfaxout.dat. That fixed 14-digit width lets ProcessOutgoingConfirmation compare times
    ''' with &gt; as plain strings.
    ''' </summary>
    Private dtLastFaxIn As String
    Private dtLastFaxOut As String
    ''' <summary>
    ''' Both are built in OnStart from StrSynergyDataDirectory plus Fax\FaxInbox\ or Fax\FaxOutbox\.
    ''' StrFaxDocPathOutBox is the folder where ProcessOutgoingConfirmation looks up a sent PDF by
    ''' file name.
    ''' </summary>
    Private StrFaxDocPath As String
    Private StrFaxDocPathOutBox As String
    ''' <summary>
    ''' Mail settings filled for each notification row by GetUserEmailDetails and
    ''' GetSmtpServerEmailSettings, then read by SendEMail. They are class fields, so both
    ''' notification workers write the same values. The port and auth-method defaults only hold
    ''' until a smtpserver row has been read.
    ''' </summary>
    Public StrUserEmailAddress As String
    Public StrSmtpServersmtpdisplayname As String
    Public StrSmtpServersmtpserver As String
    Public StrSmtpServersmtpemailaddress As String
    Public StrSmtpServersmtpemailpassword As String
    Public IntSmtpServersmtpport As Integer = 25
    Public StrSmtpServersmtpauthmethod As String = "AUTO"
    Public StrSmtpServerpopserver As String
    Public StrSmtpServerpopaddress As String
    Public StrSmtpServerpoppassword As String
    Public IntSmtpServerpopport As Integer = 110
    Public IntSmtpServerpopbeforesmtprequired As Integer = 0
    ''' <summary>
    ''' Turns on the step-by-step logging in SendEMail and in the sent-notification timer. It starts
    ''' False.
    ''' </summary>
    Private logemail As Boolean = False

    ''' <summary>
    ''' A single MailMan instance is reused for every email. SendEMail sets its SMTP and POP
    ''' properties again on each call, so whichever settings were loaded last are the ones used.
    ''' </summary>
    Private WithEvents MyMailman As New MailMan

    ''' <summary>
    ''' Startup order matters here. The connection string must be built from the registry before any
    ''' database call, and the data directory must be loaded before the fax folder paths are derived
    ''' from it. Each registry value that is missing is replaced by a default, and that default is
    ''' written back so the next start finds it.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Only the existence of test.dat next to the executable is checked, not its contents; if
        ' present, the shared test flag is switched on.
        If File.Exists(AppPath() & "test.dat") Then
            mdlcommon.BolTest = True
        End If
        MySQLHostname = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Hostname", "")
        ' RegValue gives Nothing when the value is absent. The default is then used now and also
        ' written back under the same value name.
        If MySQLHostname Is Nothing Then
            MySQLHostname = "localhost"
            WriteToRegistry(Microsoft.Win32.RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Hostname", MySQLHostname)
        End If
        MySQLPort = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Port", "")
        If MySQLPort Is Nothing Then
            MySQLPort = "3306"
            WriteToRegistry(Microsoft.Win32.RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Port", MySQLPort)
        End If
        StrEncryptedUsername = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Username", "")
        ' The username and password are stored base64-encoded and decoded here. The Nothing check
        ' below relies on base64Decode giving Nothing for a missing value, which is what triggers
        ' the default.
        MySQLUsername = base64Decode(StrEncryptedUsername)
        If MySQLUsername Is Nothing Then
            MySQLUsername = "sm"
            StrEncryptedUsername = base64Encode(MySQLUsername)
            WriteToRegistry(Microsoft.Win32.RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Username", StrEncryptedUsername)
        End If
        StrEncryptedPassword = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Password", "")
        MySQLPassword = base64Decode(StrEncryptedPassword)
        If MySQLPassword Is Nothing Then
            ' The default is encoded with base64Encode before it is written. This keeps the
            ' registry value in the same encoded form that the decode above expects on the next
            ' start.
            MySQLPassword = "<mysql-password>"
            StrEncryptedPassword = base64Encode(MySQLPassword)
            WriteToRegistry(Microsoft.Win32.RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Password", StrEncryptedPassword)
        End If
        ' pooling=false makes every New MySqlConnection in this class open a fresh server
        ' connection. The helpers below depend on having separate connections, because a
        ' connection with an open data reader cannot run a second command. The database name is
        ' fixed in this string.
        MySQLMasterConnectionString = "pooling=false; User=" & MySQLUsername & "; Host=" & MySQLHostname & "; Port=" & MySQLPort & "; Database=zalnodor; Password=" & MySQLPassword
        ' Both loaders need the connection string built just above. StrSynergyDataDirectory must
        ' end with a path separator, because folder names are appended to it directly.
        GetDBSettings()
        GetSynergyDataDirectorySettings()
        StrFaxDocPath = mdlcommon.StrSynergyDataDirectory & "Fax\FaxInbox\"
        StrFaxDocPathOutBox = mdlcommon.StrSynergyDataDirectory & "Fax\FaxOutbox\"

        ' Loads the last incoming and outgoing fax times from their .dat files. On first run, each
        ' file is created holding the current time.
        GetLastIncomingFaxDateTime()
        GetLastOutgoingFaxDateTime()
        GetDocDatingSetting()
        ' Sends the fax server a hosts file and queues the command that installs it. That command
        ' only reaches the server later, through bgwprocesshylafaxcommands.
        UpdateHostsFileOnHylafaxServer()
        ' Adds the faxenabled column if it is missing, then sets it to 1 on settings row 1.
        EnableFaxInDatabase()
    End Sub

    ''' <summary>
    ''' No shutdown work is done; timers and background workers are not stopped or awaited here.
    ''' </summary>
    Protected Overrides Sub OnStop()
    End Sub
    ''' <summary>
    ''' Main outgoing pass. It first flags all unsent rows as processing. Then, for each row still
    ''' without a fax job ID, it hands the already-combined PDF (multibodies) and the recipient
    ''' number to SendTheFax. A non-empty returned ID is stored as faxjobid, which removes the row
    ''' from this selection on later passes. An empty ID leaves the row selectable again next time.
    ''' </summary>
    Private Sub bgwProcessOutgoingFaxes_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwProcessOutgoingFaxes.DoWork
        Dim StrFaxID As String = ""
        MarkOutgoingMessagesAsProcessing()
        Dim strselect As String = "select id,multibodies,recipientnumber from faxoutbox where sent=0 and processing=1 and (faxjobid='' or faxjobid is null)"
        ' The updates inside the loop open connections of their own. This one stays busy with
        ' RdrSelect until the loop ends.
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdSelect As New MySqlCommand(strselect, cnMain)
        Try
            cnMain.Open()
            Dim RdrSelect As MySqlDataReader = cmdSelect.ExecuteReader
            Do While RdrSelect.Read
                Try
                    LogMessage("submitting job to sendfax routine", False)
                    ' Column 0 is read as a string and converted implicitly to SendTheFax's Int64
                    ' id parameter. Any exception from SendTheFax is swallowed and treated as "no
                    ' job ID".
                    StrFaxID = SendTheFax(RdrSelect.GetString(0), RdrSelect.GetString(1), RdrSelect.GetString(2))
                Catch
                    StrFaxID = ""
                End Try
                If StrFaxID <> "" Then
                    LogMessage("User Submitted Jobid=" & StrFaxID, False)
                    LogMessage("Updating Fax Record with JobID", False)
                    ' bgwCheckOutgoingStatus_DoWork later matches a file named after this job ID
                    ' plus .jobid against faxjobid. That match is how the fax server's own job ID
                    ' gets stored on the row.
                    MarkOutgoingMessageWithJobID(RdrSelect.GetInt64(0), StrFaxID)
                    UpdateFaxRecordStatus(RdrSelect.GetInt64(0), "Submitted to Fax Server")
                Else
                    LogMessage("User Submitted Jobid was NOTHING", False)
                End If
            Loop
            RdrSelect.Close()
            cnMain.Close()
        Catch myerror As MySqlException
            LogMessage(myerror.Message, False)
        End Try
        ' Runs after every pass to report rows whose submission started but never received a job
        ' ID.
        CheckBadSubmit()
    End Sub
    ''' <summary>
    ''' Second handler on the same bgwProcessOutgoingFaxes.DoWork event, so it runs on that worker
    ''' every time the worker starts, alongside bgwProcessOutgoingFaxes_DoWork. It converts and
    ''' combines the source documents itself through SendTheFaxOld. It only picks rows whose
    ''' converttotiftries is still 0.
    ''' </summary>
    Private Sub bgwProcessOutgoingFaxesOld(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwProcessOutgoingFaxes.DoWork
        Dim Llicense As New Aspose.Words.License
        ' The license file is named without a folder, so it is resolved against the process's
        ' current directory rather than the executable's folder.
        Llicense.SetLicense("Aspose.Words.lic")

        Dim StrFaxID As String = ""

        MarkOutgoingMessagesAsProcessing()
        ' converttotiftries=0 limits this pass to rows never attempted. SendTheFaxOld sets the
        ' column to 1 as its first step, and CheckBadSubmit moves stalled rows to 2.
        Dim strselect As String = "select recipientnumber,recipientname,sendercompanyname,senderfaxnumber,subject,note,id,documentname,body,coverpage,coverpagetype,sent,userid,datetime,clientid,caseid,sendername,casedocpath,multibodies from faxoutbox where sent=0 and processing=1 and (faxjobid='' or faxjobid is null) and converttotiftries=0"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdSelect As New MySqlCommand(strselect, cnMain)
        Try
            cnMain.Open()
            Dim RdrSelect As MySqlDataReader = cmdSelect.ExecuteReader
            Do While RdrSelect.Read
                Try
                    LogMessage("submitting job to sendfax routine", False)
                    ' Arguments are taken by position in the select list above: 6 is id, 16
                    ' sendername, 17 casedocpath and 18 multibodies. Changing that list means
                    ' renumbering this call. GetString throws on a NULL column, and the Catch
                    ' below turns that into an empty job ID.
                    StrFaxID = SendTheFaxOld(RdrSelect.GetString(0), RdrSelect.GetString(1), RdrSelect.GetString(2), RdrSelect.GetString(3), RdrSelect.GetString(4), RdrSelect.GetString(5), RdrSelect.GetInt64(6), RdrSelect.GetString(7), RdrSelect.GetString(8), RdrSelect.GetString(9), RdrSelect.GetString(10), RdrSelect.GetString(16), RdrSelect.GetString(17), RdrSelect.GetString(18))
                Catch
                    StrFaxID = ""
                End Try
                If StrFaxID <> "" Then
                    LogMessage("User Submitted Jobid=" & StrFaxID, False)
                    LogMessage("Updating Fax Record with JobID", False)
                    MarkOutgoingMessageWithJobID(RdrSelect.GetInt64(6), StrFaxID)
                    UpdateFaxRecordStatus(RdrSelect.GetInt64(6), "Submitted to Fax Server")
                Else
                    ' Here the empty-ID case is logged through LogMessageLocalFile. MySQL errors
                    ' for the whole pass are swallowed without any log line.
                    LogMessageLocalFile("User Submitted Jobid was NOTHING")
                End If
            Loop
            RdrSelect.Close()
            cnMain.Close()
        Catch myerror As MySqlException

        End Try
        CheckBadSubmit()
    End Sub
    ''' <summary>
    ''' Marks every unsent row as processing, including rows already submitted. The selections that
    ''' follow narrow this down to rows without a job ID.
    ''' </summary>
    Private Sub MarkOutgoingMessagesAsProcessing()
        Dim strupdate As String = "update faxoutbox set processing=1 where sent=0"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdupdate As New MySqlCommand(strupdate, cnMain)
        If IsTest Then
            LogMessage("Fax Marking as Processing", False)
        End If
        Try
            cnMain.Open()
            cmdupdate.ExecuteNonQuery()
            cnMain.Close()
        Catch myerror As MySqlException
            LogMessage(myerror.Message, False)
        End Try
    End Sub
    Private Sub CheckBadSubmit()
        ' Picks rows that SendTheFaxOld started (converttotiftries=1) but that still have an empty
        ' job ID more than two minutes after their datetime. The cutoff is compared as yyyy-MM-dd
        ' HH:mm:ss text; for example, at 10:05:00 the cutoff is 10:03:00 on the same day. Rows
        ' whose faxjobid is NULL rather than empty do not match.
        Dim strselect As String = "select id,recipientnumber from faxoutbox where sent=0 and processing=1 and faxjobid='' and converttotiftries=1 and datetime<'" & Format(Now.AddMinutes(-2), "yyyy-MM-dd HH:mm:ss") & "'"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(strselect, cnMain)
        Try
            cnMain.Open()
            Dim rdrselect As MySqlDataReader
            rdrselect = cmdselect.ExecuteReader
            Do While rdrselect.Read
                Try
                    UpdateFaxRecordStatus(rdrselect.GetInt64(0), "Unable to Submit Fax")
                    ' Setting tries to 2 takes the row out of both this check (which needs 1) and
                    ' the old submission pass (which needs 0). Each stalled row is therefore
                    ' reported once.
                    UpdateFaxRecordConvertToTifTries(rdrselect.GetInt64(0), 2)
                Catch
                End Try
            Loop
            rdrselect.Close()
            cnMain.Close()
        Catch myerror As MySqlException
        End Try
    End Sub
    ''' <summary>
    ''' The job ID is bound as a parameter. The numeric id is embedded in quotes, which MySQL
    ''' converts when comparing it with the id column.
    ''' </summary>
    Private Sub MarkOutgoingMessageWithJobID(ByVal Int64ID As Int64, ByVal StrTheJobID As String)
        Dim strupdate As String = "update faxoutbox set faxjobid=@faxjobid where id='" & Int64ID & "'"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdupdate As New MySqlCommand(strupdate, cnMain)
        cmdupdate.Parameters.AddWithValue("@faxjobid", StrTheJobID)
        Try
            cnMain.Open()
            cmdupdate.ExecuteNonQuery()
            cnMain.Close()
        Catch myerror As MySqlException
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites the free-text status shown for one outgoing fax, keyed by row id. The status text
    ''' passes through Master_FilterSpecialDBchars before it is embedded in the SQL. Failures are
    ''' swallowed, so the stored status may not reflect a step that has already happened.
    ''' </summary>
    Private Sub UpdateFaxRecordStatus(ByVal IntMultiRecord As Long, ByVal StrStatus As String)
        Dim strupdate As String = "update faxoutbox set status='" & Master_FilterSpecialDBchars(StrStatus) & "' where id=" & IntMultiRecord & ""
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdupdate As New MySqlCommand(strupdate, cnMain)
        Try
            cnMain.Open()
            cmdupdate.ExecuteNonQuery()
            cnMain.Close()
        Catch myerror As MySqlException
        End Try
    End Sub
    ''' <summary>
    ''' Stores the page count. Callers pass CountPDFPages's result, which is 1 for a file that
    ''' cannot be opened.
    ''' </summary>
    Private Sub UpdateFaxRecordNumberOfPages(ByVal IntMultiRecord As Long, ByVal NumberOfPages As Integer)
        Dim strupdate As String = "update faxoutbox set numberofpages=" & NumberOfPages & " where id=" & IntMultiRecord & ""
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdupdate As New MySqlCommand(strupdate, cnMain)
        Try
            cnMain.Open()
            cmdupdate.ExecuteNonQuery()
            cnMain.Close()
        Catch myerror As MySqlException
        End Try
    End Sub
    ''' <summary>
    ''' Stores the file size in bytes, as given by FileInfo.Length.
    ''' </summary>
    Private Sub UpdateFaxRecordSize(ByVal IntMultiRecord As Long, ByVal TheSize As Long)
        Dim strupdate As String = "update faxoutbox set size=" & TheSize & " where id=" & IntMultiRecord & ""
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdupdate As New MySqlCommand(strupdate, cnMain)
        Try
            cnMain.Open()
            cmdupdate.ExecuteNonQuery()
            cnMain.Close()
        Catch myerror As MySqlException
        End Try
    End Sub
    ''' <summary>
    ''' Records the submission stage that other queries filter on: 0 means never tried, 1 means
    ''' SendTheFaxOld has started, and 2 means CheckBadSubmit reported the row as unable to submit.
    ''' </summary>
    Private Sub UpdateFaxRecordConvertToTifTries(ByVal IntTheFaxRecord As Long, ByVal IntTries As Int16)
        Dim strupdate As String = "update faxoutbox set converttotiftries=" & IntTries & " where id=" & IntTheFaxRecord & ""
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdupdate As New MySqlCommand(strupdate, cnMain)
        Try
            cnMain.Open()
            cmdupdate.ExecuteNonQuery()
            cnMain.Close()
        Catch myerror As MySqlException
        End Try
    End Sub
    ''' <summary>
    ''' Submits one outgoing fax whose documents are already combined into a single PDF. The PDF is
    ''' moved into Fax\FaxOutbox under a new name, and the row's body, page count and size are
    ''' updated. The PDF and a two-line .sfc control file are then handed to FTPFile for the
    ''' synergyfaxq folder. Returns the new job ID, or an empty string when the source PDF is
    ''' missing.
    ''' </summary>
    Private Function SendTheFax(ByVal id As Int64, ByVal StrCombinedPDFDocumentToFax As String, ByVal strrecipientnumber As String) As String
        SendTheFax = ""
        If File.Exists(AppPath() & "demo.dat") Then
            SendTheFax = getGUID()
        End If
        UpdateFaxRecordStatus(id, "Preparing Fax Documents")
        LogMessage("Preparing Fax Documents", False)
        ' The job ID is a brace followed by 13 characters of getGUID's result, starting at index
        ' 25. That result must be at least 38 characters long; otherwise Substring throws and the
        ' caller treats the fax as not submitted.
        Dim StrFaxID As String = "{" & getGUID.Substring(25, 13)

        SendTheFax = StrFaxID
        Dim StrThePath As String = StrSynergyDataDirectory & "Fax\FaxOutbox\"
        ' The new file name is the job ID, then the current time as yyyyMMddHHmmss, then .pdf. The
        ' folder is the same one StrFaxDocPathOutBox points at.
        Dim StrTheDestinationPathFilename As String = StrThePath & StrFaxID & Format(Now, "yyyyMMddHHmmss") & ".pdf"
        LogMessage("Moving PDF " & StrCombinedPDFDocumentToFax & " to " & StrTheDestinationPathFilename, False)
        If File.Exists(StrCombinedPDFDocumentToFax) Then
            ' File.Move takes the PDF out of its original place, so a later retry of the same row
            ' finds nothing there and returns an empty ID. Move throws if the destination name
            ' already exists.
            File.Move(StrCombinedPDFDocumentToFax, StrTheDestinationPathFilename)
            ' The row's body now points at the moved file. ProcessOutgoingConfirmation later finds
            ' this file again by name in StrFaxDocPathOutBox.
            UpdateFaxBody(id, StrTheDestinationPathFilename)
            UpdateFaxRecordStatus(id, "Uploading to Fax Server")

            Dim num As Integer = CountPDFPages(StrTheDestinationPathFilename)

            UpdateFaxRecordNumberOfPages(id, num)
            Dim info As New System.IO.FileInfo(StrTheDestinationPathFilename)
            Dim TheSize As Long = info.Length
            UpdateFaxRecordSize(id, TheSize)

            ' Strips spaces, parentheses and hyphens; for example, (555) 010-2000 becomes
            ' 5550102000.
            Dim recipientnumber As String = Replace(strrecipientnumber, " ", "")
            recipientnumber = Replace(recipientnumber, "(", "")
            recipientnumber = Replace(recipientnumber, ")", "")
            recipientnumber = Replace(recipientnumber, "-", "")
            ' Each dial-prefix flag file is checked in turn, and each one present adds its prefix
            ' in front, so the prefixes stack. With dial9.dat and dial9wait.dat both present,
            ' 5550102000 becomes 9W95550102000.
            If File.Exists(AppPath() & "dial9.dat") Then
                recipientnumber = "9" & recipientnumber
            End If
            If File.Exists(AppPath() & "dial9pause.dat") Then
                recipientnumber = "9," & recipientnumber
            End If
            If File.Exists(AppPath() & "dial9wait.dat") Then
                recipientnumber = "9W" & recipientnumber
            End If
            Dim strcontrolfile As String = New FileInfo(StrTheDestinationPathFilename).Name
            ' The control file holds the cleaned number on its first line and the PDF's bare file
            ' name on its second. AppendAllText creates the file; because it is named after the
            ' new job ID, it normally does not exist yet.
            System.IO.File.AppendAllText(AppPath() & StrFaxID & ".sfc", recipientnumber & vbNewLine & strcontrolfile & vbNewLine)
            LogMessage("Uploading " & StrTheDestinationPathFilename, False)
            ' The PDF is handed over before the control file that names it. So by the time the
            ' control file reaches the queue folder, its document is already there.
            FTPFile(StrTheDestinationPathFilename, "synergyfaxq", "")
            FTPFile(AppPath() & StrFaxID & ".sfc", "synergyfaxq", "")
            Try
                ' Once FTPFile returns, the local control file is removed; a failed delete is
                ' ignored.
                File.Delete(AppPath() & StrFaxID & ".sfc")
            Catch myerror As Exception

            End Try
            UpdateFaxRecordStatus(id, "Uploaded to Fax Server")
        Else
            ' With no source PDF, nothing is moved or uploaded. The empty ID tells the caller to
            ' leave the row as it is.
            SendTheFax = ""
            LogMessage("Unable to Send Document " & StrTheDestinationPathFilename, False)
        End If
    End Function
    ''' <summary>
    ''' Submission path that builds the fax itself. It splits StrTempMultiDocsString into source
    ''' paths and copies and flattens each PDF. Other documents are converted to PDF with
    ''' Aspose.Words; the first one is filled in as the cover page when strcoverpage is set. The
    ''' results are merged, or copied if there is only one, into the faxoutbox folder and uploaded
    ''' the way SendTheFax does. An exception after the job ID is made still reaches the caller,
    ''' which then records no job ID.
    ''' </summary>
    Private Function SendTheFaxOld(ByVal strrecipientnumber As String, ByVal strrecipientname As String, ByVal strsendercompany As String, ByVal strsenderfaxnumber As String, ByVal strsubject As String, ByVal strnote As String, ByVal id As Int64, ByVal strdocumentname As String, ByVal strbody As String, ByVal strcoverpage As String, ByVal strcoverpagetype As String, ByVal strsendername As String, ByVal StrCasePath As String, ByVal StrTempMultiDocsString As String) As String
        SendTheFaxOld = ""
        Dim delimiter As String
        Dim strarraysourcedocument() As String
        Dim MyLoopUB As Integer
        Dim strtype As String
        Dim mysourcefiles() As String
        Dim struuid As String
        Dim TempPathDirectory As String
        Dim strtext As String
        Dim strtext1 As String
        Dim StrFaxID As String

        ' Marking the row as attempted comes first. Even if anything below throws, the old
        ' submission pass will not pick the row again, and CheckBadSubmit can report it after two
        ' minutes.
        UpdateFaxRecordConvertToTifTries(id, 1)
        If File.Exists(AppPath() & "demo.dat") Then
            SendTheFaxOld = getGUID()
        End If
        Dim IntMultiRecord As Long = id
        UpdateFaxRecordStatus(IntMultiRecord, "Preparing Fax Documents")
        LogMessage("Preparing Fax Documents", False)

        LogMessage("Parsing Documents String Array", False)
        ' Three list formats are recognised. With |, each entry is a complete path:
        ' |C:\a.pdf|C:\b.docx splits into an empty first entry, then C:\a.pdf and C:\b.docx.
        ' Otherwise the separator is the first drive prefix found, and each entry is rebuilt by
        ' putting that prefix back in front.
        If StrTempMultiDocsString.Contains("|") Then
            delimiter = "|"
        ElseIf StrTempMultiDocsString.Contains(":\") Then
            ' InStr is 1-based, so the drive letter sits at 0-based index DriveLetterPosition - 2.
            ' For C:\x.pdfC:\y.doc, InStr gives 2 and the delimiter becomes C:\. All documents
            ' must then be on that same drive, and a list that starts with :\ makes Substring
            ' throw.
            Dim DriveLetterPosition As Integer = InStr(StrTempMultiDocsString, ":\")
            If DriveLetterPosition > 0 Then
                delimiter = StrTempMultiDocsString.Substring(DriveLetterPosition - 2, 1) & ":\"
            Else
                Exit Function
            End If
        Else
            ' With neither | nor a drive prefix, the list is taken as UNC paths separated by their
            ' own leading double backslash, as in \\srv\a.pdf\\srv\b.pdf.
            delimiter = "\\"
        End If
        LogMessage("Delimiter is " & delimiter, False)
        strarraysourcedocument = Split(StrTempMultiDocsString, delimiter)
        ' The list is expected to start with its delimiter, so entry 0 is empty and the documents
        ' are entries 1 to UBound. MyLoopUB is therefore the document count, and mysourcefiles
        ' gets exactly that many slots, 0 to MyLoopUB - 1.
        MyLoopUB = UBound(strarraysourcedocument)
        LogMessage("Number of documents to process is " & MyLoopUB.ToString, False)
        ReDim mysourcefiles(MyLoopUB - 1)
        'guid that will be used for the name of the subfolder to store modified versions of the source documents
        struuid = getGUID()
        TempPathDirectory = System.IO.Path.GetTempPath & struuid
        LogMessage("StrTempPathDirectory=" & TempPathDirectory, False)
        Try
            ' If the temp folder cannot be created, the error is only logged. Each copy below then
            ' fails inside its own Try block.
            Directory.CreateDirectory(TempPathDirectory)
        Catch myerror As Exception
            LogMessage("Unable to create temp directory " & myerror.Message, False)
        End Try

        ' Entry MyLoop is written to slot MyLoop - 1, so the merged fax keeps the order of the
        ' list.
        For MyLoop As Integer = 1 To MyLoopUB
            LogMessage("Processing Fax Document # " & MyLoop & "  " & strarraysourcedocument(MyLoop), False)
            strtype = ""
            ' The type test only looks at the last three characters, ignoring case. Anything not
            ' ending in pdf goes through Aspose.Words.
            If strarraysourcedocument(MyLoop).Length >= 4 Then
                If Microsoft.VisualBasic.Right(strarraysourcedocument(MyLoop), 3).ToLower = "pdf" Then strtype = "pdf"
            End If
            Try
                If strtype = "pdf" Then
                    'copy the file and queue for faxing
                    Dim PDFSourceFileName As FileInfo
                    If delimiter = "|" Then
                        PDFSourceFileName = New FileInfo(strarraysourcedocument(MyLoop))
                    Else
                        PDFSourceFileName = New FileInfo(delimiter & strarraysourcedocument(MyLoop))
                    End If

                    Try
                        ' Copies go into the temp folder, so flattening and conversion never touch
                        ' the source file. A path longer than 120 characters is cut to its first
                        ' 116 characters plus .pdf; a 130-character path, for example, ends up
                        ' exactly 120 long.
                        Dim StrPDFCopyPathFilename As String = TempPathDirectory & "\" & PDFSourceFileName.Name
                        If StrPDFCopyPathFilename.Length > 120 Then
                            StrPDFCopyPathFilename = StrPDFCopyPathFilename.Substring(0, 116) & ".pdf"
                        End If
                        If delimiter = "|" Then
                            LogMessage("Copying PDF " & strarraysourcedocument(MyLoop) & " to " & StrPDFCopyPathFilename, False)
                            File.Copy(strarraysourcedocument(MyLoop), StrPDFCopyPathFilename, True)
                        Else
                            LogMessage("Copying PDF " & delimiter & strarraysourcedocument(MyLoop) & " to " & StrPDFCopyPathFilename, False)
                            File.Copy(delimiter & strarraysourcedocument(MyLoop), StrPDFCopyPathFilename, True)
                        End If
                        mysourcefiles(MyLoop - 1) = StrPDFCopyPathFilename
                        If PDFSourceFileName IsNot Nothing Then
                            PDFSourceFileName.Attributes = FileAttributes.Normal
                            PDFSourceFileName.Refresh()
                        End If
                        If PDFSourceFileName IsNot Nothing Then PDFSourceFileName = Nothing
                        ' Flattening turns form fields into ordinary page content, so filled-in
                        ' values are part of what gets faxed. FlattenPDF swallows its own errors.
                        FlattenPDF(mysourcefiles(MyLoop - 1))
                    Catch
                    End Try
                    ' PDFs jump past the conversion block. The label sits inside the outer Try, so
                    ' a failure on one document only leaves its slot unset, and the loop moves on
                    ' to the next entry.
                    GoTo nextstep
                End If
                'NOT A PDF
                'save quoted original file to public temp directory
                Dim WordSourceFileName As FileInfo
                If delimiter = "|" Then
                    WordSourceFileName = New FileInfo(strarraysourcedocument(MyLoop))
                Else
                    WordSourceFileName = New FileInfo(delimiter & strarraysourcedocument(MyLoop))
                End If
                ' Same 120-character cap as for PDFs, except the original extension is kept
                ' instead of .pdf.
                Dim strCopyofWordDocName As String = TempPathDirectory & "\" & WordSourceFileName.Name
                If strCopyofWordDocName.Length > 120 Then
                    strCopyofWordDocName = strCopyofWordDocName.Substring(0, 116) & WordSourceFileName.Extension
                End If
                Try
                    LogMessage("Copying selected file to temp folder:  " & strCopyofWordDocName, False)
                    If delimiter = "|" Then
                        File.Copy(strarraysourcedocument(MyLoop), strCopyofWordDocName, True)
                    Else
                        File.Copy(delimiter & strarraysourcedocument(MyLoop), strCopyofWordDocName, True)
                    End If
                Catch myerror As Exception
                    LogMessage(myerror.Message, False)

                End Try

                'do word replace and save to pdf
                Try
                    LogMessage("Processing document in aspose " & strCopyofWordDocName, False)
                    ' If loading fails, only a log line is written, and mDocument still holds
                    ' whatever it held before.
                    mDocument = New Aspose.Words.Document(strCopyofWordDocName)
                Catch myerror As Exception
                    LogMessage(myerror.Message, False)
                End Try
                ' Only the first document can act as a cover page. Its placeholder texts are
                ' replaced through Range.Replace with a Regex for each placeholder. The page-count
                ' placeholder is blanked, because the page count is only computed after merging.
                If MyLoop = 1 And strcoverpage <> "" Then
                    'fill in the cover page fields
                    mDocument.Range.Replace(New Regex("{Recipient's Name}"), strrecipientname)
                    mDocument.Range.Replace(New Regex("{Recipient's Fax #}"), strrecipientnumber)
                    mDocument.Range.Replace(New Regex("{# of Pages}"), "")
                    mDocument.Range.Replace(New Regex("{Date/Time Sent}"), Format(Now, "yyyy-MM-dd HH:mm:ss"))
                    mDocument.Range.Replace(New Regex("{Subject}"), strsubject)
                    mDocument.Range.Replace(New Regex("{Note}"), strnote)
                End If
                Dim wordcopyfileinfo As FileInfo = New FileInfo(strCopyofWordDocName)
                ' Replace swaps every occurrence of the extension text in the name; for example,
                ' Letter.docx becomes Letter.pdf.
                Dim strpdfdocnameonly As String = Replace(wordcopyfileinfo.Name, wordcopyfileinfo.Extension, ".pdf")

                'convert and save to temp directory
                LogMessage("Converting and Saving using Aspose to the Temp Directory" & vbNewLine & TempPathDirectory & "\" & strpdfdocnameonly, False)
                Try
                    ' SaveToPdf writes the PDF next to the copied source in the temp folder. A
                    ' failure is logged, and the expected path is still stored below.
                    mDocument.SaveToPdf(TempPathDirectory & "\" & strpdfdocnameonly)
                    LogMessage("Done saving as pdf " & TempPathDirectory & "\" & strpdfdocnameonly, False)
                Catch myerror As Exception
                    LogMessage("Error Converting with Aspose:  " & myerror.Message, False)
                End Try
                'save new file name to the array of strings to be combined later

                LogMessage("Storing document name in array for later use", False)
                Try
                    LogMessage("MySourceFiles(MyLoop)=" & MyLoop & " " & mysourcefiles(MyLoop - 1), False)
                    ' The slot for this document receives the converted PDF's path, which is what
                    ' the merge or copy step reads.
                    mysourcefiles(MyLoop - 1) = TempPathDirectory & "\" & strpdfdocnameonly
                    LogMessage("Done saving to array", False)
                Catch

                End Try

nextstep:
            Catch myerror As Exception
            End Try
        Next MyLoop

        'combine all files in MySourceFiles Array into one combined pdf
        strtext = getGUID()

        ' The job ID is built the same way as in SendTheFax: a brace plus 13 characters of
        ' getGUID's result, starting at index 25.
        strtext1 = strtext.Substring(25, 13)
        UpdateFaxRecordStatus(IntMultiRecord, "Combining Documents")
        StrFaxID = "{" & strtext1
        SendTheFaxOld = StrFaxID
        ' The combined PDF goes into a faxoutbox folder directly under StrSynergyDataDirectory. It
        ' is named with the job ID, then yyyyMMddHHmmss, then .pdf.
        strbody = StrSynergyDataDirectory & "faxoutbox\" & StrFaxID & Format(Now, "yyyyMMddHHmmss") & ".pdf"

        LogMessage("Setting the strbody to " & strbody, False)

        Dim strtiffilename As String = StrSynergyDataDirectory & "faxoutbox\" & System.Environment.UserName & Format(Now, "yyyyMMddHHmmss") & ".tif"

        LogMessage("Setting the TifFile to " & strtiffilename, False)
        'merge or copy to faxdirectory as new faxpdf
        If MyLoopUB > 1 Then
            'combine
            Try
                ' With two or more documents, PDF4NET merges all slots into strbody in list order.
                ' Any merge error is logged, and the body column is then left unchanged.
                LogMessage("Merging Documents as one into the FaxOutbox Directory " & strbody, False)
                PDF4NET.PDFFile.PDFFile.MergeFiles(strbody, mysourcefiles)
                LogMessage("Updating the Fax Body in the db id=" & id & " with " & strbody, False)
                UpdateFaxBody(id, strbody)

            Catch myerror As Exception
                LogMessage(myerror.Message, False)
            End Try
        Else
            'copy
            LogMessage("Copying The One Document to the FaxOutbox Directory " & vbNewLine & mysourcefiles(0) & vbNewLine & strbody, False)
            ' A single document is copied rather than merged. File.Copy throws if strbody already
            ' exists, and this branch has no Try, so such an exception ends the function.
            File.Copy(mysourcefiles(0), strbody)
            LogMessage("Updating the Fax Body in the db id=" & id & " with " & strbody, False)
            UpdateFaxBody(id, strbody)
        End If
        'delete temp directory and its contents
        LogMessage("Deleting Temp Directory", False)
        ' Dir returns the temp folder's files one name at a time. It is only advanced after a
        ' successful delete, so a file that cannot be deleted is retried every 200 ms until its
        ' delete succeeds.
        Dim TempDirFilename As String = Dir(TempPathDirectory & "\*.*")
        Do While TempDirFilename <> ""
            Try
                File.Delete(TempPathDirectory & "\" & TempDirFilename)
                System.Threading.Thread.Sleep(200)
                TempDirFilename = Dir()
            Catch myerror As Exception
                System.Threading.Thread.Sleep(200)
            End Try
        Loop
        Try
            ' Directory.Delete only removes an empty folder. A failure is ignored, and the folder
            ' stays in the temp path.
            Directory.Delete(TempPathDirectory)
        Catch myerror As Exception
        End Try
        LogMessage("Finished Deleting Temp Directory", False)

        Dim strcombinedtifdoc As String = strbody
        UpdateFaxRecordStatus(IntMultiRecord, "Uploading to Fax Server")
        ' Page count and size are read from the combined PDF before upload. CountPDFPages falls
        ' back to 1 if the file cannot be opened, whereas FileInfo.Length throws if the file is
        ' missing.
        Dim num As Integer = CountPDFPages(strcombinedtifdoc)

        UpdateFaxRecordNumberOfPages(IntMultiRecord, num)
        Dim info As New System.IO.FileInfo(strcombinedtifdoc)
        Dim TheSize As Long = info.Length
        UpdateFaxRecordSize(IntMultiRecord, TheSize)

        'Send to ftp server - inbox

        Dim recipientnumber As String = Replace(strrecipientnumber, " ", "")
        ' Recipient cleanup and dial prefixes work exactly as in SendTheFax, including how the
        ' prefix files stack.
        recipientnumber = Replace(recipientnumber, "(", "")
        recipientnumber = Replace(recipientnumber, ")", "")
        recipientnumber = Replace(recipientnumber, "-", "")
        If File.Exists(AppPath() & "dial9.dat") Then
            recipientnumber = "9" & recipientnumber
        End If
        If File.Exists(AppPath() & "dial9pause.dat") Then
            recipientnumber = "9," & recipientnumber
        End If
        If File.Exists(AppPath() & "dial9wait.dat") Then
            recipientnumber = "9W" & recipientnumber
        End If
        Dim strcontrolfile As String = New FileInfo(strcombinedtifdoc).Name
        ' The control file uses the same two-line format as in SendTheFax: the number line, then
        ' the combined PDF's file name.
        System.IO.File.AppendAllText(AppPath() & StrFaxID & ".sfc", recipientnumber & vbNewLine & strcontrolfile & vbNewLine)
        LogMessage("Uploading " & strcombinedtifdoc, False)
        FTPFile(strcombinedtifdoc, "synergyfaxq", "")
        FTPFile(AppPath() & StrFaxID & ".sfc", "synergyfaxq", "")
        Try
            File.Delete(AppPath() & StrFaxID & ".sfc")
        Catch myerror As Exception

        End Try
        UpdateFaxRecordStatus(IntMultiRecord, "Uploaded to Fax Server")
    End Function
    Private Sub TestMyUpload()
        ' Get the object used to communicate with the server.
        Dim request As FtpWebRequest = WebRequest.Create("ftp://192.168.1.172/testfile.txt")
        request.Credentials = New NetworkCredential("sf", "<ftp-password>")
        request.KeepAlive = False
        request.UseBinary = True
        request.Method = WebRequestMethods.Ftp.UploadFile
        Using response As FtpWebResponse = request.GetResponse
            Using SourceStream As System.IO.Stream = response.GetResponseStream()
                Using fsThePDF As New FileStream("C:\testfile.txt", FileMode.Create)
                    Dim Buffer As Byte() = New Byte(2047) {}
                    Dim ReadCount As Integer = 0
                    Do
                        ReadCount = SourceStream.Read(Buffer, 0, Buffer.Length)
                        fsThePDF.Write(Buffer, 0, ReadCount)
                    Loop While ReadCount <> 0
                    SourceStream.Close()
                    fsThePDF.Flush()
                    fsThePDF.Close()
                End Using
                SourceStream.Close()
            End Using
            response.Close()
        End Using
    End Sub
    ''' <summary>
    ''' Flattens form fields and rewrites the file in place with compression on. Any error is
    ''' swallowed, and the file is then faxed as it is.
    ''' </summary>
    Public Sub FlattenPDF(ByVal StrPDFPath As String)
        Try
            Dim doc As PDF4NET.PDFDocument = New PDF4NET.PDFDocument(StrPDFPath)
            doc.Form.FlattenFormFields()
            doc.UseCompression = True
            doc.SaveToFile(StrPDFPath)
        Catch myerror As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The executable's folder with a trailing backslash. It is the base for all the .dat flag
    ''' files and for the local scratch files downloaded from the fax server.
    ''' </summary>
    Private Function AppPath() As String
        AppPath = My.Application.Info.DirectoryPath & "\"
    End Function
    ''' <summary>
    ''' Points the row's body column at a new PDF path. The path passes through
    ''' Master_FilterSpecialDBchars before it is embedded in the SQL text.
    ''' </summary>
    Private Sub UpdateFaxBody(ByVal Int64ID As Int64, ByVal StrTheBody As String)
        Dim strupdate As String = "update faxoutbox set body='" & Master_FilterSpecialDBchars(StrTheBody) & "' where id='" & Int64ID & "'"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdupdate As New MySqlCommand(strupdate, cnMain)
        Try
            cnMain.Open()
            cmdupdate.ExecuteNonQuery()
            cnMain.Close()
        Catch myerror As MySqlException
        End Try
    End Sub
    ''' <summary>
    ''' The timer is switched off while this handler runs, so a slow UpdatePortSettings cannot
    ''' overlap with the next tick; it is switched back on at the end. Port settings are pushed
    ''' synchronously on the timer thread, while outgoing faxes are handled on the background
    ''' worker.
    ''' </summary>
    Private Sub tmrCheckOutgoingQueue_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrCheckOutgoingQueue.Elapsed
        tmrCheckOutgoingQueue.Enabled = False
        Try
            UpdatePortSettings()
        Catch myerror As Exception

        End Try
        ' RunWorkerAsync throws if the worker is still busy, so the IsBusy check prevents that. A
        ' tick that finds the previous pass still running is simply skipped.
        If Not bgwProcessOutgoingFaxes.IsBusy Then
            bgwProcessOutgoingFaxes.RunWorkerAsync()
        End If
        tmrCheckOutgoingQueue.Enabled = True
    End Sub
    ''' <summary>
    ''' Same pattern for status polling. The worker only starts when idle, so at most one FTP status
    ''' sweep runs at a time.
    ''' </summary>
    Private Sub tmrcheckoutgoingstatus_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrcheckoutgoingstatus.Elapsed
        tmrcheckoutgoingstatus.Enabled = False
        If Not bgwCheckOutgoingStatus.IsBusy Then
            bgwCheckOutgoingStatus.RunWorkerAsync()
        End If
        tmrcheckoutgoingstatus.Enabled = True
    End Sub
    ''' <summary>
    ''' Status sweep over FTP against the fax server's synergyfaxq folder. In order, it handles
    ''' restart markers, .jobid files that link our job IDs to the server's, .sts progress files,
    ''' .done and .fail results, and .recv files for received faxes. Files are downloaded where
    ''' their content is needed, deleted on the server, and turned into faxoutbox or faxinbox
    ''' updates. In most sections, a download failure disconnects and ends the sweep, leaving the
    ''' remaining files for the next tick.
    ''' </summary>
    Private Sub bgwCheckOutgoingStatus_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwCheckOutgoingStatus.DoWork
        Dim ftp As New Chilkat.Ftp2
        Dim success As Boolean
        success = ftp.UnlockComponent("<chilkat-ftp-unlock-code>")
        If (success <> True) Then
            LogMessage(ftp.LastErrorText, False)
            Exit Sub
        End If

        'Set the FTP host
        ftp.Hostname = StrFtpHost
        ' Host, credentials and port come from shared settings. StrFtpPort is a string and is
        ' converted implicitly when it is assigned to the port.
        ftp.Username = StrFtpUsername
        ftp.Password = StrFtpPassword
        'Set the port number.
        'This is the TCP port for the control connection.  It should be set to 21
        'for FTP servers on the IANA well-known port for FTP servers.
        ftp.Port = StrFtpPort
        ' Flag files control the FTP mode. Passive mode is on unless a file named passive=false
        ' exists. PassiveUseHostAddr and UseEpsv are only switched on by their own files. Only the
        ' existence of each file matters.
        If File.Exists(AppPath() & "passive=false") Then
            ftp.Passive = False
        Else
            ftp.Passive = True
        End If
        If File.Exists(AppPath() & "passiveusehostaddr=true") Then
            ftp.PassiveUseHostAddr = True
        End If
        If File.Exists(AppPath() & "useepsv=true") Then
            ftp.UseEpsv = True
        End If
        Try

            success = ftp.Connect()
        Catch Myerror As Exception
            LogMessage(Myerror.Message, False)
        End Try
        ' A failed connect is logged together with LastErrorText and ends this sweep; the next
        ' timer tick tries again.
        If (success <> True) Then
            LogMessage("Could not connect", False)
            LogMessage(ftp.LastErrorText, False)
            Exit Sub
        End If
        ' All queue files live in synergyfaxq. If that folder cannot be entered, the sweep
        ' disconnects and stops.
        success = ftp.ChangeRemoteDir("synergyfaxq")
        If (success <> True) Then
            LogMessage(ftp.LastErrorText, False)
            ftp.Disconnect()
            Exit Sub
        End If
        Dim i As Integer
        Dim strfilename As String
        Dim strlocalpath As String
        Dim theException As Exception
        Dim strStatus As String
        Dim intFile As Int32
        Dim strMessage As String
        Dim strHylafaxJobID As String
        ' A hylafax.restarted marker is deleted. The port settings are then marked as not uploaded
        ' and pushed again at once, so UpdatePortSettings finds uploaded=0 and sends the port
        ' commands. This happens even if the remote delete fails.
        ftp.ListPattern = "hylafax.restarted"
        For i = 0 To ftp.NumFilesAndDirs - 1
            strfilename = ftp.GetFilename(i)
            success = ftp.DeleteRemoteFile(strfilename)
            If success = False Then
                LogMessage("Unable to delete remote file " & strfilename, False)

            End If
            SetPortSettingsUploaded(0)
            UpdatePortSettings()
        Next
        'recips
        ftp.ListPattern = "*.jobid"
        ' For each .jobid file: download it next to the executable, delete it on the server, and
        ' read the fax server's job ID from it.
        For i = 0 To ftp.NumFilesAndDirs - 1
            LogMessage("Getting first filename", False)
            strfilename = ftp.GetFilename(i)
            LogMessage("Processing File:  " & strfilename, False)
            strlocalpath = My.Application.Info.DirectoryPath & "\" & strfilename
            LogMessage("Saving " & strfilename & " to local " & strlocalpath, False)
            Try
                success = ftp.GetFile(strfilename, strlocalpath)
            Catch theException
                LogMessage("Error trying to save via ftp to local directory", False)
            End Try

            If (success <> True) Then
                LogMessage(ftp.LastErrorText, False)
                ftp.Disconnect()
                Exit Sub
            End If
            LogMessage("Successfully downloaded file " & strfilename, False)
            success = ftp.DeleteRemoteFile(strfilename)
            If success = False Then
                LogMessage("Unable to delete remote file " & strfilename, False)
            Else
                LogMessage("Successfully deleted remote file " & strfilename, False)
            End If
            strStatus = ""
            strHylafaxJobID = ""
            intFile = FreeFile()
            If File.Exists(strlocalpath) Then
                FileOpen(intFile, strlocalpath, OpenMode.Input)
                ' Only the first comma- or line-delimited field is read; it holds the fax server's
                ' job ID.
                Input(1, strHylafaxJobID)
                FileClose(intFile)
                ' Trim and the Replace calls strip line-break remnants. The literal texts /r and
                ' ^M are removed as well, so a stored ID never contains those character pairs.
                strHylafaxJobID = Trim(strHylafaxJobID)
                strHylafaxJobID = Replace(strHylafaxJobID, vbNewLine, "")
                strHylafaxJobID = Replace(strHylafaxJobID, vbCr, "")
                strHylafaxJobID = Replace(strHylafaxJobID, vbLf, "")
                strHylafaxJobID = Replace(strHylafaxJobID, "/r", "")
                strHylafaxJobID = Replace(strHylafaxJobID, "^M", "")
                ' The file name minus its 6-character .jobid extension is our own job ID; for
                ' example, {X.jobid gives {X. It is matched against faxjobid so the server's ID
                ' can be stored as hylafaxjobid.
                strStatus = strfilename.Substring(0, strfilename.Length - 6)
                ' An empty ID skips the link, but the status below is still set to Queued in Fax
                ' Server.
                If strHylafaxJobID <> "" Then
                    UpdateFaxHylafaxJobID(strStatus, strHylafaxJobID)
                End If
                Try
                    File.Delete(strlocalpath)
                Catch
                End Try
                UpdateWinFaxStatus(strStatus, "Queued in Fax Server")
            End If
        Next
        'status
        ftp.ListPattern = "*.sts"
        For i = 0 To ftp.NumFilesAndDirs - 1
            strfilename = ftp.GetFilename(i)
            strlocalpath = My.Application.Info.DirectoryPath & "\" & strfilename

            ' Each .sts progress file is downloaded, deleted on the server, and then parsed as
            ' key:value lines.
            success = ftp.GetFile(strfilename, strlocalpath)
            If (success <> True) Then
                LogMessage(ftp.LastErrorText, False)
                ftp.Disconnect()
                Exit Sub
            End If
            LogMessage("Successfully downloaded file " & strfilename, False)
            success = ftp.DeleteRemoteFile(strfilename)
            If success = False Then
                LogMessage("Unable to delete remote file " & strfilename, False)
            Else
                LogMessage("Successfully deleted remote file " & strfilename, False)
            End If
            Dim strpages As String = ""
            Dim strtotpages As String = ""
            Dim strstatusnumber As String = ""
            Dim strstatusword As String = ""

            Dim strhylafaxjobidfromfilename As String = ""
            Dim intStsFile As Int32 = FreeFile()
            If File.Exists(strlocalpath) Then
                ' The server's job ID is the file name without its first character and without the
                ' 4-character .sts extension; for example, A123.sts gives 123.
                strhylafaxjobidfromfilename = strfilename.Substring(1, strfilename.Length - 5)
                LogMessage("the hylafaxjobid is (" & strhylafaxjobidfromfilename & ")", False)
                FileOpen(intStsFile, strlocalpath, OpenMode.Input)
                Dim strTheLine As String = ""

                Do
                    Try
                        ' Each line is read inside its own Try, so a bad line is skipped. Only the
                        ' keys state, npages, totpages and status are kept, and the last
                        ' occurrence of each wins.
                        strTheLine = LineInput(intStsFile)
                        strTheLine = Trim(strTheLine)
                        strTheLine = Replace(strTheLine, vbNewLine, "")
                        strTheLine = Replace(strTheLine, vbCr, "")
                        strTheLine = Replace(strTheLine, vbLf, "")
                        strTheLine = Replace(strTheLine, "/r", "")
                        strTheLine = Replace(strTheLine, "^M", "")
                        If strTheLine.Contains(":") Then
                            Dim astrcommand() As String
                            Dim strcommand As String

                            ' Splitting on every colon keeps only the text between the first and
                            ' second colon; for example, status:Busy: retry gives Busy.
                            astrcommand = Strings.Split(strTheLine, ":")
                            strcommand = astrcommand(0)

                            Select Case strcommand
                                Case "state"
                                    strstatusnumber = astrcommand(1)
                                Case "npages"
                                    strpages = astrcommand(1)
                                Case "totpages"
                                    strtotpages = astrcommand(1)
                                Case "status"
                                    strstatusword = astrcommand(1)
                            End Select
                        End If
                    Catch ex As Exception

                    End Try
                Loop Until EOF(intStsFile) = True
                FileClose(intStsFile)
                Try
                    File.Delete(strlocalpath)
                Catch theException

                End Try

                strMessage = strstatusword

                ' The numeric state chooses the message. 7 gives Call Completed. 6 gives a
                ' progress line, such as In Progress 2 of 5 Pages when npages is 2 and totpages is
                ' 5. 3, or any value not listed, shows the status text as received. The message is
                ' written to every row with this hylafaxjobid.
                Select Case strstatusnumber
                    Case "7"
                        strMessage = "Call Completed"
                    Case "3"
                        strMessage = strstatusword
                    Case "6"

                        strMessage = "In Progress " & strpages & " of " & strtotpages & " Pages"

                End Select
                UpdateFaxHylafaxStatus(strhylafaxjobidfromfilename, strMessage)
            End If
        Next
        '.done
        ftp.ListPattern = "*.done"
        ' .done files are not downloaded; the job ID in the file name is enough to mark the fax as
        ' completed. The two lookups below must run before UpdateFaxSentHylafaxJobID, because both
        ' queries only match rows with sent=0.
        For i = 0 To ftp.NumFilesAndDirs - 1
            strfilename = ftp.GetFilename(i)
            Dim strhylafaxjobidfromfilename As String = ""
            ' Drops the first character and the 5-character .done extension; for example,
            ' A123.done gives 123.
            strhylafaxjobidfromfilename = strfilename.Substring(1, strfilename.Length - 6)
            LogMessage("the hylafaxjobid is (" & strhylafaxjobidfromfilename & ")", False)
            success = ftp.DeleteRemoteFile(strfilename)
            If success = False Then
                LogMessage("Unable to delete remote file " & strfilename, False)
            Else
                LogMessage("Successfully deleted remote file " & strfilename, False)
            End If
            Dim strsentpathfilename As String
            strsentpathfilename = GetSentDocumentPathFilenameusingHylafaxJobID(strhylafaxjobidfromfilename)
            Dim strwinjobidfromhylafaxjobid As String
            strwinjobidfromhylafaxjobid = GetWinJobIDwithHylafaxJobID(strhylafaxjobidfromfilename)
            LogMessage("Original Sent file is " & strsentpathfilename, False)
            UpdateFaxHylafaxStatus(strhylafaxjobidfromfilename, "Call Completed")
            ' Once sent=1 is set, ProcessOutgoingConfirmation is given the current time as the
            ' send time, because the .done file is not read.
            UpdateFaxSentHylafaxJobID(strhylafaxjobidfromfilename)
            LogMessage("About to ProcessOutgoingConfirmation on outgoing document " & strsentpathfilename & " for winjobid " & strwinjobidfromhylafaxjobid & " at " & Now.ToString, False)
            ProcessOutgoingConfirmation(strsentpathfilename, Now, strwinjobidfromhylafaxjobid)

        Next
        'failed
        ftp.ListPattern = "*.fail"
        ' .fail files are downloaded so their status line can supply the reason. The row then gets
        ' the status Failed <reason> and failed=1, while sent stays 0.
        For i = 0 To ftp.NumFilesAndDirs - 1
            strfilename = ftp.GetFilename(i)
            Dim strhylafaxjobidfromfilename As String = ""
            ' Same name rule as for .done; for example, A123.fail gives 123.
            strhylafaxjobidfromfilename = strfilename.Substring(1, strfilename.Length - 6)
            LogMessage("the hylafaxjobid is (" & strhylafaxjobidfromfilename & ")", False)
            strlocalpath = My.Application.Info.DirectoryPath & "\" & strfilename
            success = ftp.GetFile(strfilename, strlocalpath)
            If (success <> True) Then
                LogMessage(ftp.LastErrorText, False)
                ftp.Disconnect()
                Exit Sub
            Else
                success = ftp.DeleteRemoteFile(strfilename)
                If success = False Then
                    LogMessage("Unable to delete remote file " & strfilename, False)
                Else
                    LogMessage("Successfully deleted remote file " & strfilename, False)
                End If
                Dim strsentpathfilename As String
                strsentpathfilename = GetSentDocumentPathFilenameusingHylafaxJobID(strhylafaxjobidfromfilename)
                Dim strwinjobidfromhylafaxjobid As String
                strwinjobidfromhylafaxjobid = GetWinJobIDwithHylafaxJobID(strhylafaxjobidfromfilename)
                LogMessage("Original Attempted Sent file is " & strsentpathfilename, False)
                Dim strfinalstatus As String = ""
                ' Must be read before the local copy is deleted below. With no status line, the
                ' stored text is just Failed followed by a space.
                strfinalstatus = "Failed " & GetStatusFromHylafaxQfile(strlocalpath)
                Try
                    File.Delete(strlocalpath)
                Catch myerror As Exception

                End Try
                UpdateFaxHylafaxStatus(strhylafaxjobidfromfilename, strfinalstatus)
                UpdateFaxFailedHylafaxJobID(strhylafaxjobidfromfilename)
                LogMessage("Outgoing Failed " & strsentpathfilename & " for winjobid " & strwinjobidfromhylafaxjobid & " at " & Now.ToString, False)
            End If

        Next
        'recv
        ftp.ListPattern = "*.recv"
        ' A .recv file announces a received fax whose PDF has the same base name. The PDF is
        ' fetched first. If that fetch fails, the .recv file is left on the server and picked up
        ' again in the next sweep.
        For i = 0 To ftp.NumFilesAndDirs - 1
            strfilename = ftp.GetFilename(i)
            Dim strreceivedfilename As String = ""
            ' Drops the 5-character .recv extension; for example, fax007.recv gives fax007, whose
            ' PDF is fax007.pdf.
            strreceivedfilename = strfilename.Substring(0, strfilename.Length - 5)
            LogMessage("the received hylafax filename is (" & strreceivedfilename & ")", False)
            strlocalpath = My.Application.Info.DirectoryPath & "\" & strreceivedfilename & ".pdf"
            success = ftp.GetFile(strreceivedfilename & ".pdf", strlocalpath)
            If (success <> True) Then
                LogMessage(ftp.LastErrorText, False)
            Else
                success = ftp.DeleteRemoteFile(strreceivedfilename & ".pdf")
                If success = False Then
                    LogMessage("Unable to delete remote file " & strreceivedfilename & ".pdf", False)
                Else
                    LogMessage("Successfully deleted remote file " & strreceivedfilename & ".pdf", False)
                End If
                ' strlocalpath is reused for the .recv file. The PDF's local path is rebuilt
                ' separately when CreateFaxInRecord is called.
                strlocalpath = My.Application.Info.DirectoryPath & "\" & strfilename
                success = ftp.GetFile(strfilename, strlocalpath)
                If (success <> True) Then
                    LogMessage(ftp.LastErrorText, False)
                    ftp.Disconnect()
                    Exit Sub
                Else
                    success = ftp.DeleteRemoteFile(strfilename)
                    If success = False Then
                        LogMessage("Unable to delete remote file " & strfilename, False)
                    Else
                        LogMessage("Successfully deleted remote file " & strfilename, False)
                    End If
                    Dim strphoneline As String = ""
                    Dim strrecfaxnumber As String = ""
                    Dim strcsid As String = ""
                    Dim strdateandtime As String = ""
                    LogMessage("About to Read the recv file locally", False)
                    Dim intRecvFile As Int32 = FreeFile()
                    FileOpen(intRecvFile, strlocalpath, OpenMode.Input)
                    Dim intlinenumber As Integer = 1
                    Dim strtheline As String = ""
                    Do
                        Try
                            strtheline = LineInput(intRecvFile)
                            strtheline = Trim(strtheline)
                            strtheline = Replace(strtheline, vbNewLine, "")
                            strtheline = Replace(strtheline, vbCr, "")
                            strtheline = Replace(strtheline, vbLf, "")
                            strtheline = Replace(strtheline, "/r", "")
                            strtheline = Replace(strtheline, "^M", "")
                            LogMessage("The Line is:" & vbNewLine & strtheline, False)
                            Select Case intlinenumber
                                Case 1
                                    strphoneline = strtheline
                                Case 2
                                    strrecfaxnumber = strtheline
                                    strcsid = GetHylafaxPortCSIDassignment(strrecfaxnumber)
                                Case 4
                                    strdateandtime = strtheline
                            End Select
                        Catch error1 As Exception
                            LogMessage("Got error reading the recv file locally:  " & error1.Message, False)
                        End Try
                        intlinenumber = intlinenumber + 1
                    Loop Until EOF(intRecvFile) = True
                    FileClose(intRecvFile)
                    LogMessage("Deleting local files", False)
                    Try
                        File.Delete(strlocalpath)
                    Catch ex As Exception

                    End Try
                    LogMessage("About to insert the fax record into the database" & My.Application.Info.DirectoryPath & "\" & strreceivedfilename & ".pdf " & strrecfaxnumber & " " & strcsid & " " & strdateandtime & " " & strphoneline, False)
                    CreateFaxInRecord(My.Application.Info.DirectoryPath & "\" & strreceivedfilename & ".pdf", strrecfaxnumber, strphoneline, strdateandtime, strcsid)
                End If
            End If
        Next
        ' Only reached when no section stopped the sweep early.
        ftp.Disconnect()
    End Sub
    ''' <summary>
    ''' Returns the text after status: on the last status line of a downloaded file. Returns an
    ''' empty string if the file is missing or has no such line. Because the line is split on every
    ''' colon, only the text up to the next colon is kept.
    ''' </summary>
    Private Function GetStatusFromHylafaxQfile(ByVal StrPathFile As String) As String
        GetStatusFromHylafaxQfile = ""
        Dim StrTempPath As String = StrPathFile
        Dim status As String = ""
        Dim intFile As Int32 = FreeFile()
        If File.Exists(StrTempPath) Then
            FileOpen(intFile, StrTempPath, OpenMode.Input)
            Dim strTheLine As String = ""


            Do
                Try
                    strTheLine = LineInput(intFile)
                    strTheLine = Trim(strTheLine)
                    strTheLine = Replace(strTheLine, vbNewLine, "")
                    strTheLine = Replace(strTheLine, vbCr, "")
                    strTheLine = Replace(strTheLine, vbLf, "")
                    strTheLine = Replace(strTheLine, "/r", "")
                    strTheLine = Replace(strTheLine, "^M", "")
                    If strTheLine.Contains(":") Then
                        Dim astrcommand() As String
                        Dim strcommand As String

                        astrcommand = Strings.Split(strTheLine, ":")
                        strcommand = astrcommand(0)
                        Select Case strcommand

                            Case "status"
                                status = astrcommand(1)


                        End Select
                    End If
                Catch ex As Exception

                End Try
            Loop Until EOF(intFile) = True
            FileClose(intFile)
            GetStatusFromHylafaxQfile = status
        End If
    End Function
    ''' <summary>
    ''' Maps a device name to the CSID configured for it. ttyS and ttyACM are stripped, Val reads
    ''' the remaining number, and 1 is added: ttyS0 or ttyACM0 reads column port1, and ttyS3 reads
    ''' port4. An unrecognised name gives Val 0, and so port1. Only the first row of
    ''' hylafaxportcsids is read. The result is empty when there is no row, or when the column does
    ''' not exist and MySQL raises an error.
    ''' </summary>
    Private Function GetHylafaxPortCSIDassignment(ByVal StrHylafaxDeviceID As String) As String
        GetHylafaxPortCSIDassignment = ""
        Dim StrFormattedHylafaxDeviceID As String = Replace(StrHylafaxDeviceID, "ttyS", "")
        StrFormattedHylafaxDeviceID = Replace(StrFormattedHylafaxDeviceID, "ttyACM", "")
        StrFormattedHylafaxDeviceID = (Val(StrFormattedHylafaxDeviceID) + 1).ToString
        LogMessage("The formated port number is " & StrFormattedHylafaxDeviceID, False)
        Dim Strselect As String = "select port" & StrFormattedHylafaxDeviceID & " from hylafaxportcsids"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(Strselect, cnMain)
        Try
            cnMain.Open()
            Dim rdrSelect As MySqlDataReader
            rdrSelect = cmdselect.ExecuteReader
            If rdrSelect.Read Then
                GetHylafaxPortCSIDassignment = rdrSelect.GetString(0) & ""
            End If
        Catch myerror As MySqlException
            LogMessage("Mysql Error at Main.UpdateFaxHylafaxJobID", False)
        Finally
            If cnMain IsNot Nothing Then
                cnMain.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Opens the PDF only to read its page count. Any failure, including a missing file, yields 1.
    ''' </summary>
    Public Function CountPDFPages(ByVal StrfilePathName As String) As Integer
        Try
            Dim doc As PDF4NET.PDFDocument = New PDF4NET.PDFDocument(StrfilePathName)
            CountPDFPages = doc.Pages.Count
            doc.Dispose()
        Catch
            CountPDFPages = 1
        End Try
    End Function
    ''' <summary>
    ''' Looks up our job ID for a fax-server job ID, among unsent rows only, so it must run before
    ''' the row is marked sent. Returns -1 as text when no row matches.
    ''' </summary>
    Private Function GetWinJobIDwithHylafaxJobID(ByVal StrHylafaxJobID As String) As String
        GetWinJobIDwithHylafaxJobID = "-1"
        Dim Strselect As String = "select faxjobid from faxoutbox where hylafaxjobid='" & Master_FilterSpecialDBchars(StrHylafaxJobID) & "' and sent=0"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(Strselect, cnMain)
        Try
            cnMain.Open()
            Dim rdrselect As MySqlDataReader
            rdrselect = cmdselect.ExecuteReader
            If rdrselect.Read Then
                GetWinJobIDwithHylafaxJobID = rdrselect.GetString(0) & ""
            End If
        Catch myerror As MySqlException
            LogMessage("Mysql Error at Main.UpdateFaxHylafaxJobID", False)
        Finally
            If cnMain IsNot Nothing Then
                cnMain.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns the body path of the unsent row with this server job ID, or an empty string. Like
    ''' GetWinJobIDwithHylafaxJobID, it stops matching once sent=1.
    ''' </summary>
    Private Function GetSentDocumentPathFilenameusingHylafaxJobID(ByVal StrHylafaxJobID As String) As String
        GetSentDocumentPathFilenameusingHylafaxJobID = ""
        Dim Strselect As String = "select body from faxoutbox where hylafaxjobid='" & Master_FilterSpecialDBchars(StrHylafaxJobID) & "' and sent=0"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(Strselect, cnMain)
        Try
            cnMain.Open()
            Dim rdrselect As MySqlDataReader
            rdrselect = cmdselect.ExecuteReader
            If rdrselect.Read Then
                GetSentDocumentPathFilenameusingHylafaxJobID = rdrselect.GetString(0) & ""
            End If
        Catch myerror As MySqlException
            LogMessage("Devart Mysql Error at Main.UpdateFaxHylafaxJobID", False)
        Finally
            If cnMain IsNot Nothing Then
                cnMain.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Links our job ID to the server's: every row with this faxjobid gets the given hylafaxjobid.
    ''' The later .sts, .done and .fail handling finds rows only through hylafaxjobid, so without
    ''' this link those updates change nothing.
    ''' </summary>
    Private Sub UpdateFaxHylafaxJobID(ByVal StrWinJobID As String, ByVal StrHylafaxJobID As String)
        Dim strupdate As String = "update faxoutbox set hylafaxjobid='" & Master_FilterSpecialDBchars(StrHylafaxJobID) & "' where faxjobid =@faxjobid"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(strupdate, cnMain)
        cmdselect.Parameters.AddWithValue("@faxjobid", StrWinJobID)
        Try
            cnMain.Open()
            cmdselect.ExecuteNonQuery()
        Catch myerror As MySqlException
            LogMessage("Devart Mysql Error at Main.UpdateFaxHylafaxJobID", False)
        Finally
            If cnMain IsNot Nothing Then
                cnMain.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Marks every row with this server job ID as sent. After that, the two sent=0 lookups above no
    ''' longer find them.
    ''' </summary>
    Private Sub UpdateFaxSentHylafaxJobID(ByVal StrHylafaxJobID As String)
        Dim strupdate As String = "update faxoutbox set sent=1 where hylafaxjobid =@hylafaxjobid"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(strupdate, cnMain)
        cmdselect.Parameters.AddWithValue("@hylafaxjobid", StrHylafaxJobID)
        Try
            cnMain.Open()
            cmdselect.ExecuteNonQuery()
        Catch myerror As MySqlException
            LogMessage("Devart Mysql Error at Main.UpdateFaxSentHylafaxJobID", False)
        Finally
            If cnMain IsNot Nothing Then
                cnMain.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sets failed=1 but leaves sent at 0, so the row can still appear in the unsent-fax trouble
    ''' notification.
    ''' </summary>
    Private Sub UpdateFaxFailedHylafaxJobID(ByVal StrHylafaxJobID As String)
        Dim strupdate As String = "update faxoutbox set failed=1 where hylafaxjobid =@hylafaxjobid"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(strupdate, cnMain)
        cmdselect.Parameters.AddWithValue("@hylafaxjobid", StrHylafaxJobID)
        Try
            cnMain.Open()
            cmdselect.ExecuteNonQuery()
        Catch myerror As MySqlException
            LogMessage("Devart Mysql Error at Main.UpdateFaxSentHylafaxJobID", False)
        Finally
            If cnMain IsNot Nothing Then
                cnMain.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Status update keyed by the server's job ID; used for progress, completion and failure texts.
    ''' </summary>
    Private Sub UpdateFaxHylafaxStatus(ByVal StrHylafaxJobID As String, ByVal StrStatus As String)
        Dim strupdate As String = "update faxoutbox set status='" & Master_FilterSpecialDBchars(StrStatus) & "' where hylafaxjobid =@hylafaxjobid"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(strupdate, cnMain)
        cmdselect.Parameters.AddWithValue("@hylafaxjobid", StrHylafaxJobID)
        Try
            cnMain.Open()
            cmdselect.ExecuteNonQuery()
        Catch myerror As MySqlException
            LogMessage("Devart Mysql Error at Main.UpdateFaxHylafaxStatus", False)
        Finally
            If cnMain IsNot Nothing Then
                cnMain.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Status update keyed by our own job ID; used while the row is found through faxjobid.
    ''' </summary>
    Private Sub UpdateWinFaxStatus(ByVal StrWinJobID As String, ByVal StrStatus As String)
        Dim strupdate As String = "update faxoutbox set status='" & Master_FilterSpecialDBchars(StrStatus) & "' where faxjobid =@faxjobid"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(strupdate, cnMain)
        cmdselect.Parameters.AddWithValue("@faxjobid", StrWinJobID)
        Try
            cnMain.Open()
            cmdselect.ExecuteNonQuery()
        Catch myerror As MySqlException
            LogMessage("Devart Mysql Error at Main.UpdateWinFaxStatus", False)
        Finally
            If cnMain IsNot Nothing Then
                cnMain.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Registers a received fax. It counts the pages, moves the PDF into Fax\FaxInbox under a new
    ''' GUID name, and inserts a faxinbox row. StrDateTime must be in MM/dd/yy HH:mm form; it is
    ''' rewritten as yyyy-MM-dd HH:mm:ss with zero seconds. A date that does not match throws before
    ''' the move, leaving the PDF beside the executable. Insert errors are not caught here; the
    ''' Finally only closes the connection.
    ''' </summary>
    Private Sub CreateFaxInRecord(ByVal StrTheIncomingFaxPathFilenamePDF As String, ByVal StrPort As String, ByVal StrSenderNumber As String, ByVal StrDateTime As String, ByVal StrCSID As String)
        LogMessage("We are at the CreateFaxInRecord subroutine", False)
        'Get the number of pages
        Dim NumberOfPages As Integer = CountPDFPages(StrTheIncomingFaxPathFilenamePDF)
        ' One new GUID serves as both the stored PDF's name and the row id, so faxes with the same
        ' sender and time still get distinct names and ids.
        Dim StrTheNewGUID As String = System.Guid.NewGuid().ToString()
        Dim StrParsedDateTime As String = Format(System.DateTime.ParseExact(StrDateTime, "MM/dd/yy HH:mm", CultureInfo.InvariantCulture), "yyyy-MM-dd HH:mm:ss")
        'move the document to the Fax inbox directory as new name and filename
        Dim StrNewLocalPDFPathFilename As String = mdlcommon.StrSynergyDataDirectory & "Fax\FaxInbox\" & StrTheNewGUID & ".pdf"
        LogMessage("the local pdf path is:" & StrNewLocalPDFPathFilename, False)
        ' File.Move throws if the target already exists, and it removes the PDF from the
        ' executable's folder.
        File.Move(StrTheIncomingFaxPathFilenamePDF, StrNewLocalPDFPathFilename)
        Dim info As New System.IO.FileInfo(StrNewLocalPDFPathFilename)
        Dim TheSize As String = info.Length

        'Create an incoming fax record
        Dim strinsert As String
        ' Only the first ten columns carry values: pages and size are inserted as quoted text,
        ' charge and rate are 0, and the remaining eleven columns get empty strings.
        strinsert = "insert into faxinbox(faxfinaltifpathfilename,deviceid,id,transmissionend,tsid,csid,pages,size,charge,rate,customuserid,lawyerid,inbox,caseid,filenumber,surname_companyname,givennames_contact,documentname,userid,clientid,casetifpathfilename)" &
            " values(" &
            "'" & Master_FilterSpecialDBchars(StrNewLocalPDFPathFilename) & "'," &
            "'" & Master_FilterSpecialDBchars(StrPort) & "'," &
            "'" & Master_FilterSpecialDBchars(StrTheNewGUID) & "'," &
            "'" & StrParsedDateTime & "'," &
            "'" & Master_FilterSpecialDBchars(StrSenderNumber) & "'," &
            "'" & Master_FilterSpecialDBchars(StrCSID) & "'," &
            "'" & Master_FilterSpecialDBchars(NumberOfPages.ToString) & "'," &
            "'" & Master_FilterSpecialDBchars(TheSize) &
            "'," & 0 & "," & 0 & ",'','','','','','','','','','','')"

        LogMessage("Inserting the record" & vbNewLine & strinsert, True)
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdinsert As New MySqlCommand(strinsert, cnMain)
        ' Lets the insert run for up to 300 seconds.
        cmdinsert.CommandTimeout = 300
        Try
            cnMain.Open()
            cmdinsert.ExecuteNonQuery()
        Finally
            cnMain.Close()
        End Try
        LogMessage("Done Inserting the Incomming Fax Record", False)
    End Sub


    ''' <summary>
    ''' Runs the sent-fax notification worker once a minute while server-based notifications are on.
    ''' The timer is switched off on entry and switched back on only inside the If. So if the
    ''' setting is off at a tick, this timer stays stopped.
    ''' </summary>
    Private Sub tmrsentnotifications_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrsentnotifications.Elapsed
        tmrsentnotifications.Enabled = False
        If serverbasedemailnotifications Then
            tmrsentnotifications.Interval = 60000
            If Not bgwfaxsentemailnotification.IsBusy Then
                If logemail Then
                    LogMessage("calling email notification async routine", False)
                End If
                bgwfaxsentemailnotification.RunWorkerAsync()
            End If
            tmrsentnotifications.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' This handler does not switch its timer off, so it keeps ticking even while notifications are
    ''' off. The IsBusy check stops runs from overlapping.
    ''' </summary>
    Private Sub tmrcheckfaxtrouble_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrcheckfaxtrouble.Elapsed
        If serverbasedemailnotifications Then
            tmrcheckfaxtrouble.Interval = 60000
            If Not bgwfaxnotsentemailnotification.IsBusy Then
                bgwfaxnotsentemailnotification.RunWorkerAsync()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Emails the submitting user about each sent fax not yet notified, oldest first, and then sets
    ''' sentnotification=1. Rows with no user address or no SMTP host are also marked, so they are
    ''' never retried. Rows whose send fails stay at 0 and are tried again on the next minute's run.
    ''' </summary>
    Private Sub bgwfaxsentemailnotification_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwfaxsentemailnotification.DoWork
        Dim strselect As String = "select datetime,recipientnumber,numberofpages,caseid as matterid,id,userid,body,casedocpath,filenumber,surname_companyname from faxoutbox where sentnotification=0 and sent=1 order by datetime"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(strselect, cnMain)
        Dim rdrSelect As MySqlDataReader = Nothing
        Try
            cnMain.Open()
            rdrSelect = cmdselect.ExecuteReader
            Dim strdocname As String = ""
            Do While rdrSelect.Read
                strdocname = ""
                ' caseid is compared numerically with 0. A value of 0 means the fax was not tied
                ' to a matter, and the label comes from the document path, with Personal docs
                ' winning when both folder names appear. Otherwise the file number is used, or the
                ' name column when the file number is empty.
                If rdrSelect.GetString(3) = 0 Then
                    If rdrSelect.GetString(7).Contains("/Firm Docs/") Then
                        strdocname = "Firm docs"
                    End If
                    If rdrSelect.GetString(7).Contains("/Personal Docs/") Then
                        strdocname = "Personal docs"
                    End If
                Else
                    If (rdrSelect.GetString(8) & "") = "" Then
                        strdocname = rdrSelect.GetString(9)
                    Else
                        strdocname = rdrSelect.GetString(8)
                    End If
                End If
                ' User and SMTP settings are reloaded for every row. They land in the shared
                ' fields that SendEMail reads.
                GetUserEmailDetails(rdrSelect.GetString(5))
                GetSmtpServerEmailSettings()

                If StrUserEmailAddress <> "" And StrSmtpServersmtpserver <> "" Then
                    LogMessage("Preparing Email", False)
                    Dim strsubject As String
                    If rdrSelect.GetString(3) = 0 Then
                        strsubject = "Fax to " & rdrSelect.GetString(1) & " From " & strdocname & " completed"
                    Else
                        strsubject = "Fax to " & rdrSelect.GetString(1) & " Matter " & strdocname & " completed"
                    End If

                    Dim strbody As String = ""
                    strbody = strbody & "Fax Completed" & vbNewLine
                    strbody = strbody & "Sent At:  " & Format(rdrSelect.GetDateTime(0), "yyyy-MM-dd HH:mm:ss") & vbNewLine
                    strbody = strbody & "To:       " & rdrSelect.GetString(1) & vbNewLine
                    If rdrSelect.GetString(3) = 0 Then
                        strbody = strbody & "From:   " & strdocname & vbNewLine
                    Else
                        strbody = strbody & "Matter:   " & strdocname & vbNewLine
                    End If
                    strbody = strbody & "Pages:    " & rdrSelect.GetInt32(2).ToString & vbNewLine

                    'attachment 1 fax forward
                    Try
                        ' The attachment is the fax PDF path from the body column. It is only
                        ' passed when sendattachmentwithnotifications is 1.
                        Dim strattachments(1) As String
                        strattachments(0) = rdrSelect.GetString(6) & ""
                        LogMessage("Preparing to send email notification for sent fax", False)
                        LogMessage("strsmtpaddress=" & StrSmtpServersmtpserver & " StrUserEmailPop3Address=" & StrUserEmailAddress & " subject=" & strsubject & " Body=" & strbody & " Attachment=" & strattachments(0), False)
                        If sendattachmentwithnotifications = 1 Then
                            If SendEMail(StrSmtpServersmtpemailaddress, StrUserEmailAddress, strsubject, strbody, "", "", "", strattachments) Then
                                UpdateFaxSentNotification(rdrSelect.GetInt64(4))
                            End If
                        Else
                            If SendEMail(StrSmtpServersmtpemailaddress, StrUserEmailAddress, strsubject, strbody, "", "", "") Then
                                UpdateFaxSentNotification(rdrSelect.GetInt64(4))
                            End If
                        End If
                    Catch myerror As Exception
                    End Try
                Else
                    LogMessage("Unable to send email for record " & rdrSelect.GetInt64(4) & " StrUserEmailAddress=" & StrUserEmailAddress & "StrSmtpServersmtpserver=" & StrSmtpServersmtpserver & "", False)
                    ' The row is marked as notified even though no mail went out, so it is not
                    ' retried.
                    UpdateFaxSentNotification(rdrSelect.GetInt64(4))
                End If
            Loop
        Catch myerror As Exception
        Finally
            If rdrSelect IsNot Nothing Then
                rdrSelect.Close()
            End If
            If cnMain IsNot Nothing Then
                cnMain.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sets sentnotification=1 for one row id.
    ''' </summary>
    Private Sub UpdateFaxSentNotification(ByVal Int64RecNum As Int64)
        Dim strupdate As String = "update faxoutbox set sentnotification=1 where id=" & Int64RecNum & ""
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdupdate As New MySqlCommand(strupdate, cnMain)
        Try
            cnMain.Open()
            cmdupdate.ExecuteNonQuery()
            cnMain.Close()
        Catch myerror As MySqlException
        End Try
    End Sub
    ''' <summary>
    ''' Sends one email through the shared MyMailman. To, cc and bcc lists may use commas or
    ''' semicolons; spaces are removed, and each entry is added separately. SMTP and POP settings
    ''' come from the class fields. Returns the SendEmail result, or False when an exception occurs
    ''' before SendEmail completes.
    ''' </summary>
    Private Function SendEMail(ByVal StrFemail As String, ByVal StrT As String, ByVal StrSubj As String,
                           ByVal StrBod As String, Optional ByVal StrFname As String = "", Optional ByVal Strc As String = "",
                           Optional ByVal strb As String = "", Optional ByVal ArrAttch() As String = Nothing) As Boolean
        If logemail Then
            LogMessage("At start of SendEMail routine", False)
        End If
        SendEMail = False
        Dim A As Integer
        'check for delimiter or comma to split array
        Dim strtemptoarray As String = Replace(Replace(StrT, " ", ""), ",", ";")
        Dim strtomailingarray() As String
        strtomailingarray = Split(strtemptoarray, ";")

        MyMailman.UnlockComponent("<chilkat-mail-unlock-code>")
        If logemail Then
            LogMessage("After unlock of email component", False)
        End If
        MyMailman.EnableEvents = True

        MyMailman.SmtpHost = StrSmtpServersmtpserver
        MyMailman.SmtpUsername = StrSmtpServersmtpemailaddress
        MyMailman.SmtpPassword = StrSmtpServersmtpemailpassword
        MyMailman.SmtpPort = IntSmtpServersmtpport
        If logemail Then
            LogMessage("Set mailman variables MyMailman.SmtpHost = " & StrSmtpServersmtpserver & " MyMailman.SmtpUsername = " & StrSmtpServersmtpemailaddress & "MyMailman.SmtpPassword = ********", False)
        End If
        MyMailman.MailHost = StrSmtpServerpopserver
        MyMailman.PopUsername = StrSmtpServerpopaddress
        MyMailman.PopPassword = StrSmtpServerpoppassword
        MyMailman.MailPort = IntSmtpServerpopport
        ' When the settings require POP before SMTP, CheckMail logs in to the POP server first,
        ' before the SMTP connection is opened.
        If IntSmtpServerpopbeforesmtprequired = 1 Then
            MyMailman.CheckMail()
        End If

        ' AUTO from the settings is passed on as an empty SmtpAuthMethod, which leaves the choice
        ' of method to the component.
        If StrSmtpServersmtpauthmethod = "AUTO" Then
            MyMailman.SmtpAuthMethod = ""
        Else
            MyMailman.SmtpAuthMethod = StrSmtpServersmtpauthmethod
        End If
        If logemail Then
            LogMessage("Creating Email Object", False)
        End If
        Dim email As New Chilkat.Email
        email.Subject = StrSubj
        email.Body = StrBod
        If logemail Then
            LogMessage("Addint to addresses", False)
        End If

        For A = LBound(strtomailingarray) To UBound(strtomailingarray)
            email.AddTo("", strtomailingarray(A))
        Next
        ' An empty cc or bcc string still splits into a single empty entry, so AddCC and AddBcc
        ' are each called once with an empty address.
        Dim strtcctemp As String = Replace(Replace(Strc, " ", ""), ",", ";")
        Dim strtocctemp() As String
        strtocctemp = Split(strtcctemp, ";")
        For A = LBound(strtocctemp) To UBound(strtocctemp)
            email.AddCC("", strtocctemp(A))
        Next
        Dim strtbcctemp As String = Replace(Replace(strb, " ", ""), ",", ";")
        Dim strtobcctemp() As String
        strtobcctemp = Split(strtbcctemp, ";")
        For A = LBound(strtobcctemp) To UBound(strtobcctemp)
            email.AddBcc("", strtobcctemp(A))
        Next

        ' When bcc text is given, the raw text is also copied into an X-BCC header.
        If strb <> "" Then
            email.AddHeaderField("X-BCC", strb)
        End If

        email.FromAddress = StrFemail

        'Add Attachments
        If ArrAttch IsNot Nothing Then
            ' Each path in ArrAttch is attached in turn.
            For i As Integer = LBound(ArrAttch) To UBound(ArrAttch)
                email.AddFileAttachment(ArrAttch(i))
            Next
        End If
        Dim success As Boolean
        Try
            If logemail Then
                LogMessage("Opening smtp connection", False)
            End If
            ' The SMTP connection is opened explicitly, and it is closed on both the success path
            ' and the exception path.
            MyMailman.OpenSmtpConnection()
            If logemail Then
                LogMessage("About to send the email", False)
            End If
            success = MyMailman.SendEmail(email)
            If (success <> True) Then
                LogMessage(MyMailman.LastErrorText, False)
                MsgBox(MyMailman.LastErrorText)
            Else
                If logemail Then
                    LogMessage("Email Sent" & vbNewLine & "MyMailman.SmtpHost = " & StrSmtpServersmtpserver & vbNewLine & "MyMailman.SmtpUsername = " & StrSmtpServersmtpemailaddress & vbNewLine & "MyMailman.SmtpPassword = ********" & vbNewLine & "email.Subject = " & StrSubj & vbNewLine & "email.Body = " & StrBod & vbNewLine, False)
                End If
            End If
            MyMailman.CloseSmtpConnection()
        Catch
            LogMessage(MyMailman.LastErrorText, False)
            MsgBox(MyMailman.LastErrorText)
            MyMailman.CloseSmtpConnection()
        End Try
        SendEMail = success
    End Function
    ''' <summary>
    ''' Reads the email address of the users row whose username equals the fax row's userid. Empty
    ''' when no row is found or on any error.
    ''' </summary>
    Private Sub GetUserEmailDetails(ByVal StrTheUserID As String)
        StrUserEmailAddress = ""
        Dim strselect As String = "select emailaddress from users where username=@username"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(strselect, cnMain)
        cmdselect.Parameters.AddWithValue("@username", StrTheUserID)
        Dim rdrSelect As MySqlDataReader = Nothing
        Try
            cnMain.Open()
            rdrSelect = cmdselect.ExecuteReader
            If rdrSelect.Read Then
                StrUserEmailAddress = rdrSelect.GetString(0)
            End If

        Catch myerror As Exception

        Finally
            If rdrSelect IsNot Nothing Then
                rdrSelect.Close()
            End If
            If cnMain IsNot Nothing Then
                cnMain.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Loads SMTP and POP settings from smtpserver row 1. Only the display name is reset first, so
    ''' if the row is missing or the read throws, the other fields keep their earlier values.
    ''' popbeforesend is normalised to 0 or 1.
    ''' </summary>
    Private Sub GetSmtpServerEmailSettings()
        StrSmtpServersmtpdisplayname = ""
        Dim strselect As String = "select smtpdisplayname,smtphost,smtpaddress,smtppassword,smtpport,smtpauthmethod,pophost,popaddress,poppassword,popport,popbeforesend from smtpserver where id=1"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(strselect, cnMain)
        Dim rdrSelect As MySqlDataReader = Nothing
        Try
            cnMain.Open()
            rdrSelect = cmdselect.ExecuteReader
            If rdrSelect.Read Then
                StrSmtpServersmtpdisplayname = rdrSelect.GetString(0) & ""
                StrSmtpServersmtpserver = rdrSelect.GetString(1) & ""
                StrSmtpServersmtpemailaddress = rdrSelect.GetString(2) & ""
                StrSmtpServersmtpemailpassword = rdrSelect.GetString(3) & ""
                IntSmtpServersmtpport = rdrSelect.GetInt32(4)
                StrSmtpServersmtpauthmethod = rdrSelect.GetString(5) & ""
                StrSmtpServerpopserver = rdrSelect.GetString(6) & ""
                StrSmtpServerpopaddress = rdrSelect.GetString(7) & ""
                StrSmtpServerpoppassword = rdrSelect.GetString(8) & ""
                IntSmtpServerpopport = rdrSelect.GetInt32(9)
                If rdrSelect.GetInt16(10) = 0 Then
                    IntSmtpServerpopbeforesmtprequired = 0
                Else
                    IntSmtpServerpopbeforesmtprequired = 1
                End If
            End If
        Catch myerror As Exception

        Finally
            If rdrSelect IsNot Nothing Then
                rdrSelect.Close()
            End If
            If cnMain IsNot Nothing Then
                cnMain.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Emails users about faxes still unsent 30 minutes after their datetime; for example, at 10:45
    ''' a row timed 10:14 qualifies. A successful send sets troublenotification=1, so each fax is
    ''' reported once. Rows lacking a user address or sender address are left for the next run.
    ''' </summary>
    Private Sub bgwfaxnotsentemailnotification_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwfaxnotsentemailnotification.DoWork
        Dim strselect As String = "select datetime,recipientnumber,numberofpages,caseid as matterid,id,userid,casedocpath,filenumber,surname_companyname from faxoutbox where troublenotification=0 and sent=0 and datetime<'" & Format(Now.AddMinutes(-30), "yyyy-MM-dd HH:mm:ss") & "' order by datetime"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(strselect, cnMain)
        Dim rdrSelect As MySqlDataReader = Nothing
        Try
            cnMain.Open()
            rdrSelect = cmdselect.ExecuteReader
            Dim strdocname As String = ""
            Do While rdrSelect.Read
                strdocname = ""
                If rdrSelect.GetString(3) = 0 Then
                    If rdrSelect.GetString(6).Contains("/Firm Docs/") Then
                        strdocname = "Firm docs"
                    End If
                    If rdrSelect.GetString(6).Contains("/Personal Docs/") Then
                        strdocname = "Personal docs"
                    End If
                Else
                    If (rdrSelect.GetString(7) & "") = "" Then
                        strdocname = rdrSelect.GetString(8)
                    Else
                        strdocname = rdrSelect.GetString(7)
                    End If
                End If
                GetUserEmailDetails(rdrSelect.GetString(5))
                GetSmtpServerEmailSettings()

                ' This worker checks the sender address, while the sent-fax worker checks the SMTP
                ' host.
                If StrUserEmailAddress <> "" And StrSmtpServersmtpemailaddress <> "" Then
                    Dim strsubject As String
                    If rdrSelect.GetString(3) = 0 Then
                        strsubject = "Fax NOT SENT to " & rdrSelect.GetString(1) & " From " & strdocname & ""
                    Else
                        strsubject = "Fax NOT SENT to " & rdrSelect.GetString(1) & " Matter " & strdocname & ""
                    End If
                    Dim strbody As String = ""
                    strbody = strbody & "Fax has NOT been sent as of yet." & vbNewLine
                    strbody = strbody & "Submitted At:  " & Format(rdrSelect.GetDateTime(0), "yyyy-MM-dd HH:mm:ss") & vbNewLine
                    strbody = strbody & "To:       " & rdrSelect.GetString(1) & vbNewLine
                    If rdrSelect.GetString(3) = 0 Then
                        strbody = strbody & "From:   " & strdocname & vbNewLine
                    Else
                        strbody = strbody & "Matter:   " & strdocname & vbNewLine
                    End If
                    strbody = strbody & "Pages:    " & rdrSelect.GetInt32(2).ToString & vbNewLine
                    Try
                        If SendEMail(StrSmtpServersmtpemailaddress, StrUserEmailAddress, strsubject, strbody, "", "", "") Then
                            UpdateTroubleNotification(rdrSelect.GetInt64(4))
                        End If
                    Catch myerror As Exception

                    End Try
                End If
            Loop
        Catch myerror As Exception
        Finally
            If rdrSelect IsNot Nothing Then
                rdrSelect.Close()
            End If
            If cnMain IsNot Nothing Then
                cnMain.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sets troublenotification=1 for one row id.
    ''' </summary>
    Private Sub UpdateTroubleNotification(ByVal Int64RecNum As Int64)
        Dim strupdate As String = "update faxoutbox set troublenotification=1 where id=" & Int64RecNum & ""
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdupdate As New MySqlCommand(strupdate, cnMain)
        Try
            cnMain.Open()
            cmdupdate.ExecuteNonQuery()
            cnMain.Close()
        Catch myerror As MySqlException
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when at least one faxoutbox row has this job ID. If the query fails or reads no
    ''' row, the function returns its default value, False.
    ''' </summary>
    Private Function BolFaxJobExistsOutgoing(ByVal StrJobID As String) As Boolean
        Dim Strselect As String = "select count(id) from faxoutbox where faxjobid=@faxjobid"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdfaxout As New MySqlCommand(Strselect, cnMain)
        cmdfaxout.Parameters.AddWithValue("@faxjobid", StrJobID)
        Try
            cnMain.Open()
            Dim rdrfaxout As MySqlDataReader
            rdrfaxout = cmdfaxout.ExecuteReader
            If rdrfaxout.Read Then
                If rdrfaxout.GetInt16(0) = 0 Then
                    BolFaxJobExistsOutgoing = False
                Else
                    BolFaxJobExistsOutgoing = True
                End If
            End If
            rdrfaxout.Close()
            cnMain.Close()
        Catch myerror As MySqlException

        End Try
    End Function
    ''' <summary>
    ''' Finishes a completed outgoing fax. It finds the fax's PDF in StrFaxDocPathOutBox by name and
    ''' stamps a sent banner on every page. It then copies the PDF into the matter folder under a
    ''' dated name that is not already taken, posts a billing transaction for matter faxes, and
    ''' writes the final state to faxoutbox. Afterwards it updates the last outgoing time kept in
    ''' lastfaxout.dat. When no row has this job ID, for example when the caller got -1, only the
    ''' time tracking runs.
    ''' </summary>
    Private Sub ProcessOutgoingConfirmation(ByVal StrTheSentFaxDoc As String, dtSendDateTime As DateTime, ByVal StrSentFaxJobID As String)
        ' Send time and completion time both come from the single time passed in.
        Dim StrLocalSendDateTime As String = Format(dtSendDateTime, "yyyy-MM-dd HH:mm:ss")
        Dim StrLocalCompletionDatetime As String = Format(dtSendDateTime, "yyyy-MM-dd HH:mm:ss")
        Dim strresponsiblelawyer As String = ""
        Dim sendclientid As Long = -1
        Dim sendcaseid As Long = -1
        If BolTest Then
            LogMessage("At ProcessOutgoingConfirmation", False)
        End If
        'update the time on a last outgoing date tracker - update function
        Dim strnewfaxoutdatetime As String = dtLastFaxOut
        ' Uses the same 14-digit form as dtLastFaxOut, so the two can be compared as text further
        ' down.
        Dim StrnewOutboundFirstFileDateTime As String = Format(dtSendDateTime, "yyyyMMddHHmmss")
        If BolFaxJobExistsOutgoing(StrSentFaxJobID) Then
            If BolTest Then
                LogMessage("BolFaxJobExistsOutgoing = True", False)
            End If
            ' Only the base name of the body path is used: the folder is replaced by
            ' StrFaxDocPathOutBox and the extension by .pdf. For example, a body of D:\any\{X.pdf
            ' maps to StrFaxDocPathOutBox plus {X.pdf.
            Dim MyFilenameOnly As String = System.IO.Path.GetFileNameWithoutExtension(New FileInfo(StrTheSentFaxDoc).FullName)

            If BolTest Then
                LogMessage("MyFilenameOnly = " & MyFilenameOnly, False)

            End If
            Dim StrDestLibraryPathFilename As String = StrFaxDocPathOutBox & MyFilenameOnly & ".pdf"
            If BolTest Then
                LogMessage("StrDestLibraryPathFilename = " & StrDestLibraryPathFilename, False)
            End If

            'process billing details
            Dim strsqloutput As String = "select casedocpath,description,senderfaxnumber,sendercompanyname,recipientnumber,recipientname,clientid,caseid,responsiblelawyer,userid from faxoutbox where faxjobid=@faxjobid"
            ' Fax details are read by job ID. If the query fails, all the strings stay empty and
            ' both ids stay -1, which the billing check below treats as a matter.
            Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
            Dim cmdfaxout As New MySqlCommand(strsqloutput, cnMain)
            cmdfaxout.Parameters.AddWithValue("@faxjobid", StrSentFaxJobID)

            If BolTest Then
                LogMessage("Obtaining Fax Detail for Sent Fax Copy to case=" & strsqloutput & "", False)
            End If
            Dim rdroutput As MySqlDataReader
            Dim strdocpath As String = ""
            Dim strdescr As String = ""
            Dim strsenderfaxnum As String = ""
            Dim strsendercompany As String = ""
            Dim strrecipientnum As String = ""
            Dim strrecipientname As String = ""
            Dim strwinuserid As String = ""
            Try
                cnMain.Open()
                rdroutput = cmdfaxout.ExecuteReader
                If rdroutput.Read Then
                    strdocpath = rdroutput.GetString(0) & ""
                    strdescr = rdroutput.GetString(1) & ""
                    strsenderfaxnum = rdroutput.GetString(2) & ""
                    strsendercompany = rdroutput.GetString(3) & ""
                    strrecipientnum = rdroutput.GetString(4) & ""
                    strrecipientname = rdroutput.GetString(5) & ""
                    sendclientid = rdroutput.GetInt64(6)
                    sendcaseid = rdroutput.GetInt64(7)
                    strresponsiblelawyer = rdroutput.GetString(8) & ""
                    strwinuserid = rdroutput.GetString(9) & ""
                End If
                rdroutput.Close()
                cnMain.Close()

            Catch myerror As Exception
            End Try
            If BolTest Then
                LogMessage("Finished Query", False)
            End If
            ' Pages are counted before the banner is added; the count is 1 if the file cannot be
            ' opened.
            Dim pagecount As Integer = CountPDFPages(StrDestLibraryPathFilename)
            If BolTest Then
                LogMessage("Number of pages = " & pagecount & "", False)
            End If
            'add banner text on pdf+pages
            Dim banner_text As String = Format(dtSendDateTime, "MMM dd,yyyy HH:mm:ss tt") & " FROM: " & strsenderfaxnum & " " & strsendercompany & " TO: " & strrecipientnum & " " & strrecipientname
            If BolTest Then
                LogMessage("Banner Text = " & banner_text & "", False)
            End If
            ' The banner is written into the library copy itself, before that copy is duplicated
            ' into the matter folder, so both copies carry it.
            BannerPDF(StrDestLibraryPathFilename, banner_text)
            'copy to the case directory under a dated name that does not already exist
            Dim StrTheCaseDateYYYYMMDDadded As String = DocDate(Now)
            Dim StrFinalCASEPDFPathFileName As String
            If BolTest Then
                LogMessage("Determining StrFinalCASEPDFPathFileName", False)
                LogMessage("StrDocPath = " & strdocpath, False)
            End If
            ' The name is the matter folder, the document date, -FAX-OUT-, the description, and
            ' .pdf. When that name is taken, PathFilenameNoDuplicate inserts -1, -2 and so on
            ' before -FAX-OUT-. strdocpath must end with a path separator.
            StrFinalCASEPDFPathFileName = PathFilenameNoDuplicate(strdocpath & StrTheCaseDateYYYYMMDDadded, "-FAX-OUT-" & strdescr & ".pdf")
            ' A name longer than 254 characters is cut to 251 characters plus .pdf, 255 in total.
            If StrFinalCASEPDFPathFileName.Length > 254 Then
                StrFinalCASEPDFPathFileName = StrFinalCASEPDFPathFileName.Substring(0, 251) & ".pdf"
            End If
            LogMessage("Copying Sent Fax to Case Source=" & StrDestLibraryPathFilename & vbNewLine & "PathFilename=" & StrFinalCASEPDFPathFileName, False)
            Try
                File.Copy(StrDestLibraryPathFilename, StrFinalCASEPDFPathFileName)
            Catch myerror As Exception
                LogMessage(myerror.Message, False)
            End Try
            ' The billing fields are reset before loading. Otherwise, a fax whose matter has no
            ' matching transaction type would reuse the previous fax's values.
            PubStr_TransactionDescription = ""
            PubStr_SelectedTransactionType = ""
            PubStr_SelectedBillingcode = ""
            Dim StrSendSubBillingCode As String = ""
            PubStr_Rate = "0.00"
            Dim StrTransactionAmount As String = "0.00"
            Dim IntBillEntryIsBillable As Integer = 1
            Dim StrBillEntryBillableReason As String = ""
            ' The responsible lawyer read from faxoutbox is replaced by the one recorded for the
            ' matter id.
            strresponsiblelawyer = MatterResponsibleLawyer(sendcaseid)
            StrSendSubBillingCode = MatterSubBillingCode(sendcaseid)
            Dim StrSendingFileNumber As String = MatterFilenumber(sendcaseid)
            'Post transaction/billing information of sent fax - first find if a fax transaction type exists and if so then fill the variables with it else tell the user
            If sendcaseid <> 0 Then 'Only do this if its a matter otherwise ignore this code.
                ' Billing applies only to matter faxes, and only when a fax transaction type
                ' exists for the matter's sub-billing code. Otherwise a log line is written and
                ' the amount stays 0.00.
                If FaxTransactionTypeExists(StrSendSubBillingCode) Then
                    If BolTest Then
                        LogMessage("FaxTransactionTypeExists", False)
                    End If
                    ' 9 is passed as the autoposttype filter for the transactiontypes lookup.
                    LoadAutoPostTransactionDetails(9, StrSendSubBillingCode)
                    If BolTest Then
                        LogMessage("LoadAutoPostTransactionDetails", False)
                    End If
                    ' The amount is rate times pages; for example, rate 0.25 on 4 pages gives 1.
                    ' The Double result is stored as text in StrTransactionAmount.
                    StrTransactionAmount = Val(PubStr_Rate) * Convert.ToDouble(pagecount)
                    LogMessage("About to PostNewTransaction - " & PubStr_TransactionDescription & "," & PubStr_Rate & "," & PubStr_SelectedTransactionType & ",'" & PubStr_SelectedBillingcode & "'", False)
                    PostNewTransaction(StrSendingFileNumber, StrLocalCompletionDatetime, StrLocalSendDateTime, strresponsiblelawyer, sendclientid, sendcaseid, PubStr_TransactionDescription, PubStr_SelectedTransactionType, PubStr_SelectedBillingcode, StrSendSubBillingCode, PubStr_Rate, pagecount, StrTransactionAmount, IntBillEntryIsBillable, StrBillEntryBillableReason, strwinuserid, "")
                    If BolTest Then
                        LogMessage("After PostNewTransaction", False)
                    End If
                Else
                    LogMessage("There is no Fax Transaction setup for this matter!", False)
                End If
            End If
            'update record for sent item in fax out box
            Dim DecCharge As Decimal = 0.0

            LogMessage("Updating Record for Sent Fax " & StrSentFaxJobID, False)
            Dim info As New System.IO.FileInfo(StrDestLibraryPathFilename)
            Dim TheSize As Long = info.Length
            LogMessage("Number of Pages=" & pagecount, False)
            LogMessage("DecCharge=" & DecCharge, False)

            ' Non-matter faxes are stored with charge and rate 0. Matter faxes get the computed
            ' amount and rate, converted from strings to Decimal on the call.
            If sendcaseid = 0 Then
                SynergyUpdateSentOutgoingFax(StrSentFaxJobID, StrDestLibraryPathFilename, StrFinalCASEPDFPathFileName, pagecount, 0, 0, TheSize)
            Else
                SynergyUpdateSentOutgoingFax(StrSentFaxJobID, StrDestLibraryPathFilename, StrFinalCASEPDFPathFileName, pagecount, StrTransactionAmount, PubStr_Rate, TheSize)
            End If

        End If
        'track changes to update the new most recent outgoing file time
        If StrnewOutboundFirstFileDateTime > strnewfaxoutdatetime Then
            ' Comparing as text works because both values are 14-digit yyyyMMddHHmmss strings, in
            ' which a later time sorts higher.
            strnewfaxoutdatetime = StrnewOutboundFirstFileDateTime
        End If

        'has the time changed
        If strnewfaxoutdatetime > dtLastFaxOut Then
            'store the new time in memory and in the file
            dtLastFaxOut = strnewfaxoutdatetime
            ' Only a newer time gets this far, so this path only ever moves the stored time
            ' forward, both in memory and in lastfaxout.dat.
            LogMessage("Updating new last outgoing date to " & dtLastFaxOut.ToString, False)
            UpdateLastOutgoingFaxDateTime(dtLastFaxOut)
        End If
    End Sub
    ''' <summary>
    ''' Fills the shared PubStr_ billing fields from the first transactiontypes row matching the
    ''' autopost type and the sub-billing code. A NULL billing code becomes an empty string. When no
    ''' row matches or the query fails, the fields keep whatever the caller set before.
    ''' </summary>
    Private Sub LoadAutoPostTransactionDetails(ByVal IntAutoPosttype As Integer, ByVal StrTheSubBillingCode As String)
        Dim strselect As String
        Dim cnMain As MySqlConnection = Nothing
        Dim rdrSelect As MySqlDataReader = Nothing
        Try
            strselect = "select description,rate,type,billingcode from transactiontypes where autoposttype=" & IntAutoPosttype & " and subbillingcode=@subbillingcode"
            cnMain = New MySqlConnection(MySQLMasterConnectionString)
            Dim cmdselect As New MySqlCommand(strselect, cnMain)
            cmdselect.Parameters.AddWithValue("@subbillingcode", StrTheSubBillingCode)
            cnMain.Open()
            LogMessage(strselect, False)
            rdrSelect = cmdselect.ExecuteReader
            If rdrSelect.Read Then
                PubStr_TransactionDescription = rdrSelect.GetString(0)
                PubStr_Rate = rdrSelect.GetDecimal(1).ToString
                PubStr_SelectedTransactionType = rdrSelect.GetString(2)
                If rdrSelect.IsDBNull(3) Then
                    LogMessage("Matter Subbillingcode was null", False)
                    PubStr_SelectedBillingcode = ""
                Else
                    PubStr_SelectedBillingcode = rdrSelect.GetString(3)
                End If
            End If
            LogMessage("LoadAutoPostTransactionDetails - " & PubStr_TransactionDescription & "," & PubStr_Rate & "," & PubStr_SelectedTransactionType & ",'" & PubStr_SelectedBillingcode & "'", False)
        Catch myerror As Exception

        Finally
            If rdrSelect IsNot Nothing Then
                rdrSelect.Close()
                rdrSelect = Nothing
            End If
            If cnMain IsNot Nothing Then
                cnMain.Close()
                cnMain = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Loads dtLastFaxOut, first creating lastfaxout.dat with the current time if the file does not
    ''' exist. Input reads comma- or line-delimited fields until EOF, so the last field in the file
    ''' wins; read errors are skipped.
    ''' </summary>
    Private Sub GetLastOutgoingFaxDateTime()
        If Not File.Exists(AppPath() & "lastfaxout.dat") Then
            UpdateLastOutgoingFaxDateTime(Format(Now, "yyyyMMddHHmmss"))

        End If
        Dim intFile As Int32 = FreeFile()
        FileOpen(intFile, AppPath() & "lastfaxout.dat", OpenMode.Input)
        Do Until EOF(intFile)
            Try
                Input(intFile, dtLastFaxOut)
                LogMessage("Got Startup Last Sent Fax DateTime=" & dtLastFaxOut.ToString & " from " & AppPath() & "lastfaxout.dat", False)
            Catch
            End Try
        Loop
        FileClose(intFile)
    End Sub
    ''' <summary>
    ''' OpenMode.Output replaces the file's contents, so the file holds a single line after each
    ''' write.
    ''' </summary>
    Private Sub UpdateLastIncomingFaxDateTime(ByVal dtLastDateTime As String)
        Dim intFile As Int32 = FreeFile()
        FileOpen(intFile, AppPath() & "lastfaxin.dat", OpenMode.Output)
        PrintLine(intFile, dtLastDateTime)
        FileClose(intFile)
    End Sub
    Private Sub UpdateLastOutgoingFaxDateTime(ByVal dtLastDateTime As String)
        Dim intFile As Int32
        intFile = FreeFile()
        FileOpen(intFile, AppPath() & "lastfaxout.dat", OpenMode.Output)
        PrintLine(intFile, dtLastDateTime)
        FileClose(intFile)
    End Sub
    ''' <summary>
    ''' Reads the document dating format used by DocDate from firmdetails row 1. IntDocDateFormat
    ''' keeps its earlier value when the row is missing or the query fails.
    ''' </summary>
    Private Sub GetDocDatingSetting()
        'Select Configuration Options
        Dim strSelect As String = "select documentdatingformat from firmdetails where id=1"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(strSelect, cnMain)
        Try
            cnMain.Open()
            Dim rdrselect As MySqlDataReader
            rdrselect = cmdselect.ExecuteReader
            If rdrselect.Read Then
                IntDocDateFormat = rdrselect.GetInt32(0)
            End If
            rdrselect.Close()
            cnMain.Close()

        Catch myerror As MySqlException
        End Try
        LogMessage("Finished GetDocDatingSetting", False)
    End Sub
    ''' <summary>
    ''' Adds the faxenabled column to settings. Once the column exists, the ALTER fails with a
    ''' MySqlException that is swallowed, so running this on every start leaves the table unchanged.
    ''' </summary>
    Private Sub AddEnableFaxInDatabase()
        Dim strSelect As String = "ALTER TABLE `settings` ADD COLUMN `faxenabled` INT(1) NULL DEFAULT '1' AFTER `id`"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(strSelect, cnMain)
        Try
            cnMain.Open()
            cmdselect.ExecuteNonQuery()
            cnMain.Close()

        Catch myerror As MySqlException
        End Try
    End Sub
    ''' <summary>
    ''' The column check runs first, so the update below always has a column to write.
    ''' </summary>
    Private Sub EnableFaxInDatabase()
        AddEnableFaxInDatabase()
        Dim strSelect As String = "update settings set faxenabled=1 where id=1"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(strSelect, cnMain)
        Try
            cnMain.Open()
            cmdselect.ExecuteNonQuery()
            cnMain.Close()

        Catch myerror As MySqlException
        End Try
    End Sub
    ''' <summary>
    ''' Works like GetLastOutgoingFaxDateTime, but for incoming faxes, using lastfaxin.dat and
    ''' dtLastFaxIn.
    ''' </summary>
    Private Sub GetLastIncomingFaxDateTime()
        If Not File.Exists(AppPath() & "lastfaxin.dat") Then
            UpdateLastIncomingFaxDateTime(Format(Now, "yyyyMMddHHmmss"))
        End If
        Dim intFile As Int32 = FreeFile()
        FileOpen(intFile, AppPath() & "lastfaxin.dat", OpenMode.Input)
        Do Until EOF(intFile)
            Try
                Input(intFile, dtLastFaxIn)
                LogMessage("Got Startup Last DateTime=" & dtLastFaxIn.ToString & " from " & AppPath() & "lastfaxin.dat", False)
            Catch
            End Try
        Loop
        FileClose(intFile)
    End Sub
    ''' <summary>
    ''' Stamps one line of small Arial text near the top of every page, reading Successfully Sent:
    ''' &lt;banner&gt; Page: n Of N, centred horizontally. The file is overwritten in place, and any
    ''' error is ignored.
    ''' </summary>
    Private Sub BannerPDF(ByVal StrTheFile As String, ByVal StrTheBanner As String)
        Try
            Dim LeftMargin As Decimal = 0.5
            Dim topMargin As Decimal = 0.2
            Dim doc As PDF4NET.PDFDocument = New PDF4NET.PDFDocument(StrTheFile)
            Dim pen As New PDF4NET.Graphics.PDFPen()
            Dim brush As New PDF4NET.Graphics.PDFBrush()
            Dim pageWidth As Integer
            Dim pageHeight As Integer
            pageWidth = doc.PageWidth  ' pages default to 72 dpi (8.5 x 72 = 612, 11 x 72 = 792)
            pageHeight = doc.PageHeight

            Dim font As New PDF4NET.Graphics.PDFFont(PDF4NET.Graphics.FontFace.Arial, 6.0!)
            font.Bold = False

            Dim PageNumber As Integer
            Dim LeftStart As Integer
            Dim TopStart As Integer
            Dim TextWidth As Integer
            For PageNumber = 1 To doc.Pages.Count
                ' For a 612 x 792 page these work out to 36 and 14.4. The second becomes 14 after
                ' conversion to Integer, and that value is used as the top of the banner text.
                Dim XStartPos As Integer = (pageWidth / 8.5) * LeftMargin
                Dim yStartpos As Integer = (pageHeight / 11) * topMargin

                Dim MyPrintText As String = PageNumber.ToString
                'header/title bar

                Dim MyPrintTextTwo As String = "Successfully Sent: " & StrTheBanner & " Page: " & MyPrintText & " Of " & doc.Pages.Count.ToString
                ' Centring uses the measured width: a measured width of 400 on a 612-wide page
                ' starts at (612 - 400) / 2 = 106. Every page uses the document's page size.
                TextWidth = font.MeasureString(MyPrintTextTwo)
                Dim textHeight As Integer = font.Metrics.XHeight / 1000 * 10
                LeftStart = (pageWidth - TextWidth) / 2
                TopStart = yStartpos

                Dim blackColor As New PDF4NET.Graphics.PDFColor(0, 0, 0)

                pen = New PDF4NET.Graphics.PDFPen(blackColor, 0.1)
                brush = New PDF4NET.Graphics.PDFBrush(blackColor)

                ' Pages is 0-based, while PageNumber counts from 1.
                doc.Pages(PageNumber - 1).Canvas.DrawText(MyPrintTextTwo, font, pen, brush, LeftStart, TopStart)
            Next PageNumber
            'saving
            doc.SaveToFile(StrTheFile)
            doc.Dispose()
        Catch myerror As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds the document date prefix: format 1 gives yyyy-MM-dd, and any other value gives
    ''' yyyyMMdd.
    ''' </summary>
    Private Function DocDate(ByVal dtDateIn As DateTime) As String
        Select Case IntDocDateFormat
            Case 1
                DocDate = Format(dtDateIn, "yyyy-MM-dd")
            Case Else
                DocDate = Format(dtDateIn, "yyyyMMdd")
        End Select
    End Function
    ''' <summary>
    ''' Returns prefix plus postfix. If that file exists, it tries prefix-1 plus postfix, then
    ''' prefix-2 plus postfix, and so on until a free name is found; for example, P with
    ''' -FAX-OUT-X.pdf becomes P-1-FAX-OUT-X.pdf when P-FAX-OUT-X.pdf exists.
    ''' </summary>
    Private Function PathFilenameNoDuplicate(ByVal StrPrefixPathFilenameRequested As String, ByVal StrPostfixPathFilenameRequested As String) As String
        Dim intTheNumberToAdd As Integer = 0


        PathFilenameNoDuplicate = StrPrefixPathFilenameRequested & StrPostfixPathFilenameRequested
        While File.Exists(PathFilenameNoDuplicate)
            intTheNumberToAdd = intTheNumberToAdd + 1

            PathFilenameNoDuplicate = StrPrefixPathFilenameRequested & "-" & intTheNumberToAdd.ToString & StrPostfixPathFilenameRequested
        End While

    End Function
    ''' <summary>
    ''' Writes the final state of a completed fax, keyed by job ID: status Call Completed, sent=1,
    ''' the library path as body, the matter copy as faxfinaltifpathfilename, and the pages, charge,
    ''' rate and size. The Decimal values are concatenated into the SQL text, so their written form
    ''' follows the current culture's decimal separator.
    ''' </summary>
    Public Sub SynergyUpdateSentOutgoingFax(ByVal StrJobID As String, ByVal StrNewBody As String, ByVal StrTheFinalTifPathFilename As String, ByVal IntNumberOfPages As Integer, ByVal DecTheCharge As Decimal, ByVal DecTheRate As Decimal, ByVal LngFileSize As Long)
        Dim strupdate As String = "update faxoutbox set status='Call Completed',body='" & Master_FilterSpecialDBchars(StrNewBody) & "',faxfinaltifpathfilename='" & Master_FilterSpecialDBchars(StrTheFinalTifPathFilename) & "',sent=1,numberofpages=" & IntNumberOfPages & ",charge=" & DecTheCharge & ",rate=" & DecTheRate & ",size=" & LngFileSize & " where faxjobid=@faxjobid"
        LogMessage(strupdate, False)
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdupdate As New MySqlCommand(strupdate, cnMain)
        cmdupdate.Parameters.AddWithValue("@faxjobid", StrJobID)
        Try
            cnMain.Open()
            cmdupdate.ExecuteNonQuery()
            cnMain.Close()
        Catch myerror As MySqlException
            LogMessage(myerror.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Command-queue timer; the worker is only started when it is idle.
    ''' </summary>
    Private Sub tmrcheckhylafaxcommands_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrcheckhylafaxcommands.Elapsed
        If Not bgwprocesshylafaxcommands.IsBusy Then
            bgwprocesshylafaxcommands.RunWorkerAsync()
        End If
    End Sub
    ''' <summary>
    ''' Delivers queued shell commands to the fax server. Each hylafaxcommandqueue row, in id order,
    ''' is written to a randomly named .cmd file beside the executable, handed to FTPFile for
    ''' synergyfaxq, deleted locally, and then removed from the queue. A MySQL error stops the pass,
    ''' and the remaining rows wait for the next tick.
    ''' </summary>
    Private Sub bgwprocesshylafaxcommands_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwprocesshylafaxcommands.DoWork
        Dim HylafaxCommandQueueID As Integer = -1
        Dim strFaxCommand As String = ""
        Dim strHylafaxCommandQuery As String = "select id,faxcommand from hylafaxcommandqueue order by id"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdHylafaxCommandQuery As New MySqlCommand(strHylafaxCommandQuery, cnMain)
        Try
            cnMain.Open()
            Dim RdrHylafaxCommandQuery As MySqlDataReader
            RdrHylafaxCommandQuery = cmdHylafaxCommandQuery.ExecuteReader
            Do While RdrHylafaxCommandQuery.Read
                HylafaxCommandQueueID = RdrHylafaxCommandQuery.GetInt32(0)
                ' GetRandomFileName gives each command its own file, so several commands in one
                ' pass never append to the same file.
                strFaxCommand = System.Windows.Forms.Application.StartupPath & "\" & Path.GetRandomFileName & ".cmd"
                System.IO.File.AppendAllText(strFaxCommand, RdrHylafaxCommandQuery.GetString(1))
                FTPFile(strFaxCommand, "synergyfaxq", "")
                Try
                    File.Delete(strFaxCommand)
                Catch myerror As Exception

                End Try
                ' DeleteFaxCommand uses its own connection, because this one is still reading the
                ' queue.
                DeleteFaxCommand(HylafaxCommandQueueID)
            Loop
            RdrHylafaxCommandQuery.Close()
            cnMain.Close()
        Catch myerror As MySqlException

        End Try
    End Sub
    ''' <summary>
    ''' Pushes modem port settings when hylafaxoutgoingports has a row with uploaded=0. Each port's
    ''' flag becomes R when true and B when false, and the priorities are read as integers. The
    ''' firm's port configuration selects the command script, which is written to a random .cmd file
    ''' and handed to FTPFile. uploaded is then set to 1, so later ticks skip this until something
    ''' sets it back to 0.
    ''' </summary>
    Private Sub UpdatePortSettings()
        Dim strHylafaxDeviceIdentifier As String = ""
        Dim strportconfig As String = GetPortConfiguration()
        Dim strOutgoingPortsQuery As String = "select port1,port2,port3,port4,port5,port6,port7,port8,port1priority,port2priority,port3priority,port4priority,port5priority,port6priority,port7priority,port8priority,senderid from hylafaxoutgoingports where uploaded=0"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdOutgoingPortsQuery As New MySqlCommand(strOutgoingPortsQuery, cnMain)
        Try
            cnMain.Open()
            Dim RdrOutgoingPortsQuery As MySqlDataReader
            RdrOutgoingPortsQuery = cmdOutgoingPortsQuery.ExecuteReader
            ' Only the first row read is used, even if several are marked.
            If RdrOutgoingPortsQuery.Read Then
                Dim strTempFile As String = System.Windows.Forms.Application.StartupPath & "\" & Path.GetRandomFileName & ".cmd"
                Dim port1state As String = "B"
                Dim port2state As String = "B"
                Dim port3state As String = "B"
                Dim port4state As String = "B"
                Dim port5state As String = "B"
                Dim port6state As String = "B"
                Dim port7state As String = "B"
                Dim port8state As String = "B"

                If RdrOutgoingPortsQuery.GetBoolean(0) Then
                    port1state = "R"
                End If
                If RdrOutgoingPortsQuery.GetBoolean(1) Then
                    port2state = "R"
                End If
                If RdrOutgoingPortsQuery.GetBoolean(2) Then
                    port3state = "R"
                End If
                If RdrOutgoingPortsQuery.GetBoolean(3) Then
                    port4state = "R"
                End If
                If RdrOutgoingPortsQuery.GetBoolean(4) Then
                    port5state = "R"
                End If
                If RdrOutgoingPortsQuery.GetBoolean(5) Then
                    port6state = "R"
                End If
                If RdrOutgoingPortsQuery.GetBoolean(6) Then
                    port7state = "R"
                End If
                If RdrOutgoingPortsQuery.GetBoolean(7) Then
                    port8state = "R"
                End If
                Dim port1priority As String = RdrOutgoingPortsQuery.GetInt32(8).ToString
                Dim port2priority As String = RdrOutgoingPortsQuery.GetInt32(9).ToString
                Dim port3priority As String = RdrOutgoingPortsQuery.GetInt32(10).ToString
                Dim port4priority As String = RdrOutgoingPortsQuery.GetInt32(11).ToString
                Dim port5priority As String = RdrOutgoingPortsQuery.GetInt32(12).ToString
                Dim port6priority As String = RdrOutgoingPortsQuery.GetInt32(13).ToString
                Dim port7priority As String = RdrOutgoingPortsQuery.GetInt32(14).ToString
                Dim port8priority As String = RdrOutgoingPortsQuery.GetInt32(15).ToString
                ' senderid is only used in the USB scripts, where it is written as
                ' LocalIdentifier.
                strHylafaxDeviceIdentifier = RdrOutgoingPortsQuery.GetString(16) & ""
                Dim strfaxcommand As String = ""
                ' Serial configurations and the 1 and 2 Port configurations set state and priority
                ' through faxstate and faxconfig, one line per port. For example, under 1 Port,
                ' with port1 true and priority 5, the script is faxstate -s R ttyACM0 followed by
                ' faxconfig -m ttyACM0 ModemPriority 5.
                Select Case strportconfig
                    Case "1 Port"
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port1state & " ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyACM0 ModemPriority " & port1priority & vbNewLine

                    Case "2 Port"
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port1state & " ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port2state & " ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyACM0 ModemPriority " & port1priority & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyACM1 ModemPriority " & port2priority & vbNewLine
                    Case "4 Port"
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port1state & " ttyS0" & vbNewLine
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port2state & " ttyS1" & vbNewLine
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port3state & " ttyS2" & vbNewLine
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port4state & " ttyS3" & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyS0 ModemPriority " & port1priority & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyS1 ModemPriority " & port2priority & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyS2 ModemPriority " & port3priority & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyS3 ModemPriority " & port4priority & vbNewLine
                    Case "8 Port"
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port1state & " ttyS0" & vbNewLine
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port2state & " ttyS1" & vbNewLine
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port3state & " ttyS2" & vbNewLine
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port4state & " ttyS3" & vbNewLine
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port5state & " ttyS4" & vbNewLine
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port6state & " ttyS5" & vbNewLine
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port7state & " ttyS6" & vbNewLine
                        strfaxcommand = strfaxcommand & "/usr/sbin/faxstate -s " & port8state & " ttyS7" & vbNewLine

                        strfaxcommand = strfaxcommand & "faxconfig -m ttyS0 ModemPriority " & port1priority & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyS1 ModemPriority " & port2priority & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyS2 ModemPriority " & port3priority & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyS3 ModemPriority " & port4priority & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyS4 ModemPriority " & port5priority & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyS5 ModemPriority " & port6priority & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyS6 ModemPriority " & port7priority & vbNewLine
                        strfaxcommand = strfaxcommand & "faxconfig -m ttyS7 ModemPriority " & port8priority & vbNewLine

                    ' USB configurations rebuild each port's config file. The first echo truncates
                    ' the file with >, the next two append with >>, and cat appends the same-named
                    ' base file from /bin. Port n uses ttyACM(n-1).
                    Case "1 Port USB"
                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port1state & " > /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port1priority & " >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM0 >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                    Case "2 Port USB"
                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port1state & " > /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port1priority & " >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM0 >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port2state & " > /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port2priority & " >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM1 >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                    Case "3 Port USB"
                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port1state & " > /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port1priority & " >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM0 >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port2state & " > /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port2priority & " >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM1 >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine

                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port3state & " > /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port3priority & " >> /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM2 >> /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine
                    Case "4 Port USB"
                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port1state & " > /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port1priority & " >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM0 >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port2state & " > /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port2priority & " >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM1 >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine

                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port3state & " > /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port3priority & " >> /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM2 >> /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine

                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port4state & " > /var/spool/hylafax/etc/config.ttyACM3" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port4priority & " >> /var/spool/hylafax/etc/config.ttyACM3" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM3" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM3 >> /var/spool/hylafax/etc/config.ttyACM3" & vbNewLine
                    Case "5 Port USB"
                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port1state & " > /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port1priority & " >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM0 >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port2state & " > /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port2priority & " >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM1 >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine

                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port3state & " > /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port3priority & " >> /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM2 >> /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine

                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port4state & " > /var/spool/hylafax/etc/config.ttyACM3" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port4priority & " >> /var/spool/hylafax/etc/config.ttyACM3" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM3" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM3 >> /var/spool/hylafax/etc/config.ttyACM3" & vbNewLine

                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port5state & " > /var/spool/hylafax/etc/config.ttyACM4" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port5priority & " >> /var/spool/hylafax/etc/config.ttyACM4" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM4" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM4 >> /var/spool/hylafax/etc/config.ttyACM4" & vbNewLine
                    Case "6 Port USB"
                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port1state & " > /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port1priority & " >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM0 >> /var/spool/hylafax/etc/config.ttyACM0" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port2state & " > /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port2priority & " >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM1 >> /var/spool/hylafax/etc/config.ttyACM1" & vbNewLine

                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port3state & " > /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port3priority & " >> /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM2 >> /var/spool/hylafax/etc/config.ttyACM2" & vbNewLine

                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port4state & " > /var/spool/hylafax/etc/config.ttyACM3" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port4priority & " >> /var/spool/hylafax/etc/config.ttyACM3" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM3" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM3 >> /var/spool/hylafax/etc/config.ttyACM3" & vbNewLine

                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port5state & " > /var/spool/hylafax/etc/config.ttyACM4" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port5priority & " >> /var/spool/hylafax/etc/config.ttyACM4" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM4" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM4 >> /var/spool/hylafax/etc/config.ttyACM4" & vbNewLine

                        strfaxcommand = strfaxcommand & "echo ModemReadyState:" & port6state & " > /var/spool/hylafax/etc/config.ttyACM5" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo ModemPriority:" & port6priority & " >> /var/spool/hylafax/etc/config.ttyACM5" & vbNewLine
                        strfaxcommand = strfaxcommand & "echo LocalIdentifier:" & strHylafaxDeviceIdentifier & " >> /var/spool/hylafax/etc/config.ttyACM5" & vbNewLine
                        strfaxcommand = strfaxcommand & "cat /bin/config.ttyACM5 >> /var/spool/hylafax/etc/config.ttyACM5" & vbNewLine
                    ' An unknown or empty configuration still uploads a file containing only a
                    ' line break, and uploaded is still set to 1.
                    Case Else
                        strfaxcommand = "" & vbNewLine
                End Select
                System.IO.File.AppendAllText(strTempFile, strfaxcommand)
                FTPFile(strTempFile, "synergyfaxq", "")
                Try
                    File.Delete(strTempFile)
                Catch myerror As Exception

                End Try
                ' SetPortSettingsUploaded updates every row, not only the one that was read.
                SetPortSettingsUploaded(1)
            End If
            RdrOutgoingPortsQuery.Close()
            cnMain.Close()
        Catch myerror As MySqlException

        End Try
    End Sub
    ''' <summary>
    ''' Sets uploaded on every hylafaxoutgoingports row. 0 makes UpdatePortSettings resend on its
    ''' next call; 1 marks the settings as delivered.
    ''' </summary>
    Public Sub SetPortSettingsUploaded(ByVal IntValue As Integer)
        Dim strupdate As String = "update hylafaxoutgoingports set uploaded=" & IntValue & ""
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdupdate As New MySqlCommand(strupdate, cnMain)
        Try
            cnMain.Open()
            cmdupdate.ExecuteNonQuery()
            cnMain.Close()
        Catch myerror As MySqlException
            LogMessage(myerror.Message, False)
        End Try


    End Sub
    ''' <summary>
    ''' Removes one delivered command from hylafaxcommandqueue.
    ''' </summary>
    Public Sub DeleteFaxCommand(ByVal IntTheIDToDelete As Integer)
        Dim strupdate As String = "delete from hylafaxcommandqueue where id=" & IntTheIDToDelete & ""
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdupdate As New MySqlCommand(strupdate, cnMain)
        Try
            cnMain.Open()
            cmdupdate.ExecuteNonQuery()
            cnMain.Close()
        Catch myerror As MySqlException
            LogMessage(myerror.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Clears uploaded on each tick, so the port settings are resent on the next outgoing-queue
    ''' tick even when nothing has changed.
    ''' </summary>
    Private Sub tmrrefreshportstatus_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrrefreshportstatus.Elapsed
        Try
            SetPortSettingsUploaded(0)
        Catch myerror As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the port configuration text, such as 1 Port or 4 Port USB, from firmdetails row 1.
    ''' Empty when there is no row or on a MySQL error, and UpdatePortSettings then takes its Case
    ''' Else branch.
    ''' </summary>
    Private Function GetPortConfiguration() As String
        GetPortConfiguration = ""
        Dim Strselect As String = "select faxapplianceportconfiguration from firmdetails where id=1"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdselect As New MySqlCommand(Strselect, cnMain)
        Try
            cnMain.Open()
            Dim rdrselect As MySqlDataReader
            rdrselect = cmdselect.ExecuteReader
            If rdrselect.Read Then
                GetPortConfiguration = rdrselect.GetString(0)
            End If
            rdrselect.Close()
            cnMain.Close()
        Catch myerror As MySqlException

        End Try
    End Function
    ''' <summary>
    ''' Sends the fax server a hosts file naming this machine: a loopback line, plus this host's
    ''' first IPv4 address and its name. It then queues the command that installs the file. The file
    ''' is handed to FTPFile before the command is queued, so the command is delivered after the
    ''' file.
    ''' </summary>
    Private Sub UpdateHostsFileOnHylafaxServer()
        Dim hostName As String
        Dim strIPv4Address As String = ""

        hostName = System.Net.Dns.GetHostName()

        ' The first address with no colon and at least one dot is taken as the IPv4 address.
        ' GetHostEntry is called again on every iteration. With no IPv4 address, only the loopback
        ' line is written.
        For i As Integer = 0 To System.Net.Dns.GetHostEntry(hostName).AddressList.Length - 1
            Dim strTheIPAddress As String
            strTheIPAddress = System.Net.Dns.GetHostEntry(hostName).AddressList(i).ToString
            If Not strTheIPAddress.Contains(":") Then
                If strTheIPAddress.Contains(".") Then
                    strIPv4Address = strTheIPAddress
                    Exit For
                End If
            End If
        Next i
        Dim strHostsFile As String = System.Windows.Forms.Application.StartupPath & "\hosts"
        Dim strHostFileContent As String = ""
        strHostFileContent = strHostFileContent & "127.0.0.1   localhost localhost.localdomain synergyfaxserver.localdomain" & vbNewLine
        If strIPv4Address <> "" Then
            strHostFileContent = strHostFileContent & strIPv4Address & "   " & hostName & vbNewLine
        End If
        ' AppendAllText adds to any hosts file already beside the executable, such as one left
        ' behind by an earlier failed delete.
        System.IO.File.AppendAllText(strHostsFile, strHostFileContent)
        FTPFile(strHostsFile, "synergyfaxq", "")
        Try
            File.Delete(strHostsFile)
        Catch
        End Try
        SendUpdateHostsCommand()
    End Sub
    ''' <summary>
    ''' Queues the command that moves the uploaded hosts file over the server's hosts file; the
    ''' trailing CRLF ends the command line. Insert failures are swallowed, and the uploaded hosts
    ''' file then stays in the queue folder.
    ''' </summary>
    Private Sub SendUpdateHostsCommand()
        Dim strupdate As String = "insert into hylafaxcommandqueue(faxcommand) values('mv -f /home/sf/synergyfaxq/hosts /etc/hosts" & vbCrLf & "')"
        Dim cnMain As New MySqlConnection(MySQLMasterConnectionString)
        Dim cmdupdate As New MySqlCommand(strupdate, cnMain)
        Try
            cnMain.Open()
            cmdupdate.ExecuteNonQuery()
            cnMain.Close()
        Catch myerror As MySqlException
        End Try
    End Sub
End Class
