Imports System.ComponentModel
Imports System.IO
Imports System.Reflection

Namespace Service
    ''' <summary>
    ''' The fax service as the service host runs it: OnStart, then each timer's Elapsed handler
    ''' with the workers it starts, against the zalnodor database, the appliance stand-in and the
    ''' SMTP server. Each test but the refused one opens the Chilkat stand-in's licence itself.
    ''' </summary>
    Public Class ServiceTests
        Implements IDisposable

        ''' <summary>
        ''' Instance under test; its timers and background workers are private fields reached by
        ''' reflection through Fields.
        ''' </summary>
        Private ReadOnly Service As sfServerManager
        Private ReadOnly Outbox As String = DataFolder & "Fax/FaxOutbox/"

        ''' <summary>
        ''' Order matters here. The database and folders are reset before the service is built, and
        ''' the shared licence flag is set for every test; the tests run one at a time because of
        ''' the assembly attribute in Fixture. The timers are then stopped at once, so handlers run
        ''' only when a test calls Elapse.
        ''' </summary>
        Public Sub New()
            Reset()
            Chilkat.Licence.Granted = True
            Service = New sfServerManager
            StopTimers()
        End Sub

        ''' <summary>
        ''' Stops the timers again before disposing, so none fires while the service is torn down.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            StopTimers()
            Service.Dispose()
        End Sub

        ''' <summary>
        ''' Values of all non-public instance fields whose declared type is exactly T, read at call
        ''' time; a field declared as a base or derived type is not matched.
        ''' </summary>
        Private Function Fields(Of T)() As IEnumerable(Of T)
            Return GetType(sfServerManager).GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(T)).Select(Function(f) CType(f.GetValue(Service), T))
        End Function

        Private Sub StopTimers()
            For Each clock In Fields(Of Timers.Timer)()
                clock.Enabled = False
            Next
        End Sub

        ''' <summary>
        ''' Invokes a non-public instance method by name; an exception thrown inside it reaches the
        ''' test wrapped in a TargetInvocationException.
        ''' </summary>
        Private Sub Run(ByVal method As String, ByVal ParamArray args() As Object)
            GetType(sfServerManager).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Service, args)
        End Sub

        ''' <summary>
        ''' Runs OnStart with an empty argument array, as the service host would.
        ''' </summary>
        Private Sub Start()
            Run("OnStart", New Object() {New String() {}})
        End Sub

        ''' <summary>
        ''' Calls the timer's Elapsed handler as the timer does and waits for the workers it starts.
        ''' </summary>
        Private Sub Elapse(ByVal timer As String)
            ' The handler gets Nothing for both sender and event arguments. RunWorkerAsync marks a
            ' worker busy before it returns, so any worker started here is already busy when the
            ' wait begins, and it gets up to 60 seconds to finish.
            Run(timer & "_Elapsed", Nothing, Nothing)
            Assert.True(Until(Function() Not Fields(Of BackgroundWorker)().Any(Function(w) w.IsBusy), 60))
            ' Stops any timer left enabled during the run, so none fires between a test's steps.
            StopTimers()
        End Sub

        ''' <summary>
        ''' Writes the lines joined by line feeds, with one more line feed at the end. For example,
        ''' Drop("q21.sts", "state:6", "npages:1") writes state:6, LF, npages:1, LF, and Drop(name,
        ''' "") writes a single line feed.
        ''' </summary>
        Private Sub Drop(ByVal name As String, ByVal ParamArray lines() As String)
            File.WriteAllText(ApplianceQueue & name, String.Join(vbLf, lines) & vbLf)
        End Sub

        ''' <summary>
        ''' Reads all files matching the pattern and joins them with line feeds, so an assertion can
        ''' find a line in any of them.
        ''' </summary>
        Private Function QueuedText(ByVal pattern As String) As String
            Return String.Join(vbLf, QueuedFiles(pattern).Select(Function(f) File.ReadAllText(f)))
        End Function

        ''' <summary>
        ''' Makes a two-page outbox PDF and a faxoutbox row whose body uses the service's own path
        ''' form, StrSynergyDataDirectory with backslashes. It also adds the users row that supplies
        ''' the sender's mail address and billing id; call it once per test, since each call adds
        ''' the same user again.
        ''' </summary>
        Private Sub AddSentFax(ByVal jobId As String, ByVal hylafaxJobId As String, ByVal sent As Integer)
            MakePdf(Outbox & jobId & ".pdf", 2)
            Exec("insert into faxoutbox (faxjobid, hylafaxjobid, body, sent, userid, recipientnumber, recipientname, senderfaxnumber, sendercompanyname, description, casedocpath, clientid, caseid, filenumber, numberofpages) values (@p0, @p1, @p2, @p3, 'alice', '5559999', 'Bob', '5550001', 'Firm', 'Letter', @p4, 3, 7, 'F-7', 2)", jobId, hylafaxJobId, StrSynergyDataDirectory & "Fax\FaxOutbox\" & jobId & ".pdf", sent, DataFolder & "case/")
            Exec("insert into users (username, emailaddress, billinguserid) values ('alice', 'alice@localhost', 'B-ALICE')")
        End Sub

        <Fact>
        Public Sub S1_Start_UploadsTheHostsFileQueuesItsCommandAndEnablesFax()
            ' Dropping faxenabled makes Start add the column back, and the assertion below reads
            ' it as 1.
            Exec("alter table settings drop column if exists faxenabled")

            Start()

            Assert.Equal(DataFolder.TrimEnd("/"c) & "\", StrSynergyDataDirectory)
            Assert.Equal("127.0.0.1", StrFtpHost)
            Assert.StartsWith("127.0.0.1   localhost localhost.localdomain synergyfaxserver.localdomain", File.ReadAllText(ApplianceQueue & "hosts"))
            ' Start queues exactly one command, the one that moves the uploaded hosts file into
            ' place, ending in CRLF.
            Assert.Equal({"mv -f /home/sf/synergyfaxq/hosts /etc/hosts" & vbCrLf}, Rows("select faxcommand from hylafaxcommandqueue"))
            Assert.Equal(1, CInt(Scalar("select faxenabled from settings where id=1")))
            Assert.True(File.Exists(AppDomain.CurrentDomain.BaseDirectory & "lastfaxin.dat"))
            Assert.True(File.Exists(AppDomain.CurrentDomain.BaseDirectory & "lastfaxout.dat"))
        End Sub

        <Fact>
        Public Sub S1_Start_WithNoStoredLogin_StoresTheDefaults()
            ' Leaves no key at all, so Start has to write the defaults, which are read back and
            ' decoded from base64.
            StoreDatabaseLogin(Nothing)

            Start()

            Assert.Equal("localhost", Stored("MySQL Hostname"))
            Assert.Equal("3306", Stored("MySQL Port"))
            Assert.Equal("sm", base64Decode(Stored("MySQL Username")))
            Assert.Equal("<mysql-password>", base64Decode(Stored("MySQL Password")))
        End Sub

        <Fact>
        Public Sub S1_Start_WithNoApplianceHost_StillLoadsTheSettingsAndEnablesFax()
            ' The column has to allow NULL before it can be set to NULL; the service then yields
            ' an empty host but still loads the data directory.
            Exec("alter table firmdetails modify faxappliancehost varchar(255) null")
            Exec("update firmdetails set faxappliancehost=NULL")
            Exec("alter table settings drop column if exists faxenabled")

            Start()

            Assert.Equal("", StrFtpHost)
            Assert.Equal(DataFolder.TrimEnd("/"c) & "\", StrSynergyDataDirectory)
            Assert.Equal(1, CInt(Scalar("select faxenabled from settings where id=1")))
        End Sub

        <Fact>
        Public Sub S1_RegistryDeleteHelpers_DeleteInTheHiveTheyAreGiven()
            Const Key As String = "SOFTWARE\ZalnoDorFaxTests"
            ' The key is written first so the delete has something to remove; the helper returns
            ' True and the key is gone afterwards.
            WriteToRegistry(Microsoft.Win32.RegistryHive.LocalMachine, Key, "Value", "1")

            Assert.True(DeleteRegistryTree(Microsoft.Win32.RegistryHive.LocalMachine, Key))
            Assert.Null(Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Key))
        End Sub

        <Fact>
        Public Sub S2_OutgoingQueue_SubmitsTheFaxAndUploadsThePortSettings()
            Dim pdf As String = DataFolder & "letter.pdf"
            MakePdf(pdf, 2)
            Exec("insert into faxoutbox (id, multibodies, recipientnumber) values (5, @p0, '(555) 123-4567')", pdf)
            Dim dial9 As String = AppDomain.CurrentDomain.BaseDirectory & "dial9.dat"
            ' An empty dial9.dat beside the binaries makes the service put a 9 before the number:
            ' '(555) 123-4567' is stripped to its digits and prefixed, giving 95551234567 in the
            ' .sfc file. The Finally removes the file even if the run fails, so no other test
            ' dials with the prefix.
            File.WriteAllText(dial9, "")
            Try
                Start()
                Elapse("tmrCheckOutgoingQueue")
            Finally
                File.Delete(dial9)
            End Try

            Dim jobId As String = Scalar("select faxjobid from faxoutbox where id=5")
            Dim body As String = Scalar("select body from faxoutbox where id=5")
            ' The document is moved, not copied: body now names a file in the outbox under the job
            ' id, and the source PDF is gone.
            Assert.StartsWith(StrSynergyDataDirectory & "Fax\FaxOutbox\" & jobId, body)
            Assert.False(File.Exists(pdf))
            Assert.Equal("Submitted to Fax Server|2|" & New FileInfo(body).Length, Scalar("select concat(status,'|',numberofpages,'|',size) from faxoutbox where id=5"))
            ' The .sfc file holds the dialled number and then the uploaded document's name, each
            ' ending in CRLF.
            Assert.Equal("95551234567" & vbCrLf & New FileInfo(body).Name & vbCrLf, File.ReadAllText(ApplianceQueue & jobId & ".sfc"))
            Assert.True(File.Exists(ApplianceQueue & New FileInfo(body).Name))
            Assert.Contains("/usr/sbin/faxstate -s R ttyS0", QueuedText("*.cmd"))
            ' The port settings go up with the first outgoing run, shown by a faxstate command for
            ' the first port and by the uploaded flag set to 1.
            Assert.Equal(1, CInt(Scalar("select uploaded from hylafaxoutgoingports")))
        End Sub

        <Fact>
        Public Sub S2_OutgoingQueue_RowsWithoutTheirDocument_GetNoJobId()
            Dim pdf As String = DataFolder & "letter.pdf"
            MakePdf(pdf, 1)
            ' Row 5 has a real PDF, row 6 has a NULL multibodies and row 7 points to a file that
            ' was never made; only row 5 gets a job id.
            Exec("insert into faxoutbox (id, multibodies, recipientnumber) values (5, @p0, '5551234'), (6, NULL, '5551235'), (7, @p1, '5551236')", pdf, DataFolder & "missing.pdf")
            Start()

            Elapse("tmrCheckOutgoingQueue")

            Assert.NotEqual("", Scalar("select faxjobid from faxoutbox where id=5"))
            Assert.Equal({"", ""}, Rows("select faxjobid from faxoutbox where id in (6, 7) order by id"))
            Assert.DoesNotContain("Submitted to Fax Server", Rows("select status from faxoutbox where id in (6, 7)"))
        End Sub

        <Fact>
        Public Sub S2_PortSettings_GiveEachPortItsOwnStateAndPriority()
            ' In the 8 Port layout, port n maps to ttyS(n-1), and a value of 1 gives state R while
            ' 0 gives B. So port4=0 gives -s B ttyS3 and port5=1 gives -s R ttyS4. The priorities
            ' asserted below are the ones the service derives for ports 4, 5 and 8.
            Exec("update hylafaxoutgoingports set port1=0, port2=0, port3=0, port4=0, port5=1, port6=1, port7=0, port8=1")
            Exec("update firmdetails set faxapplianceportconfiguration='8 Port'")
            Start()
            Elapse("tmrCheckOutgoingQueue")
            Dim eight As String = QueuedText("*.cmd")
            For Each line In {"-s B ttyS3", "-s R ttyS4", "-s R ttyS5", "-s B ttyS6", "-s R ttyS7", "ttyS3 ModemPriority 5", "ttyS4 ModemPriority 4", "ttyS7 ModemPriority 1"}
                Assert.Contains(line, eight)
            Next

            ' Clears the first run's command files, so the second assertion reads only the new
            ' ones.
            For Each uploaded In QueuedFiles("*.cmd")
                File.Delete(uploaded)
            Next
            ' The first run left uploaded at 1; it goes back to 0 here so the port settings are
            ' sent again.
            Exec("update hylafaxoutgoingports set uploaded=0, port6=0, port4=1, port6priority=2")
            ' In the 6 Port USB layout, port n maps to ttyACM(n-1), and the settings are written
            ' into each modem's config file. Port4=1 gives ReadyState R on ttyACM3, port6=0 gives
            ' B on ttyACM5, and port6priority=2 is appended to the ttyACM5 file. Start is not
            ' called again, so the same started service handles this second run.
            Exec("update firmdetails set faxapplianceportconfiguration='6 Port USB'")
            Elapse("tmrCheckOutgoingQueue")
            Dim six As String = QueuedText("*.cmd")
            Assert.Contains("ModemReadyState:R > /var/spool/hylafax/etc/config.ttyACM3", six)
            Assert.Contains("ModemReadyState:B > /var/spool/hylafax/etc/config.ttyACM5", six)
            Assert.Contains("ModemPriority:2 >> /var/spool/hylafax/etc/config.ttyACM5", six)
        End Sub

        <Fact>
        Public Sub S3_StatusPoll_StoresTheJobIdAndCompletesTheSentFax()
            AddSentFax("{job1", "", 0)
            Exec("insert into matters (matter_id, filenumber, responsiblelawyer, subbillingcode) values (7, 'F-7', 'LAW', 'SUB')")
            Exec("insert into transactiontypes (autoposttype, description, rate, type, billingcode, subbillingcode) values (9, 'Fax', 1.50, 'FX', 'B1', 'SUB')")
            Directory.CreateDirectory(DataFolder & "case")
            ' The .jobid file named after the fax job carries the appliance's job number 17, and
            ' q17.done reports that job as finished. The poll stores 17, marks the row sent and
            ' Call Completed, and deletes both files.
            Drop("{job1.jobid", "17")
            Drop("q17.done", "")
            Start()

            Elapse("tmrcheckoutgoingstatus")

            Assert.Equal("17|1|Call Completed", Scalar("select concat(hylafaxjobid,'|',sent,'|',status) from faxoutbox"))
            Assert.Empty(QueuedFiles("*.jobid").Concat(QueuedFiles("*.done")))
            Assert.Contains("Successfully Sent: ", PdfText(Outbox & "{job1.pdf"))
            ' The footer stamped on each page names sender and recipient and numbers the page
            ' against the two-page total.
            Assert.Contains(" FROM: 5550001 Firm TO: 5559999 Bob Page: 2 Of 2", PdfText(Outbox & "{job1.pdf"))
            Assert.True(File.Exists(DataFolder & "case/" & Format(Now, "yyyy-MM-dd") & "-FAX-OUT-Letter.pdf"))
            ' The transaction takes the file number and responsible lawyer from the matter, the
            ' billing codes and rate from the transaction type, and the billing id from the user.
            ' Qty is the row's page count, so 2 pages at 1.50 give 3.00.
            Assert.Equal("F-7|B-ALICE|LAW|B1|SUB|1.50|2.00|3.00", Scalar("select concat_ws('|',filenumber,billinguserid,responsiblelawyer,billingcode,subbillingcode,rate,qty,charge) from transactions"))
        End Sub

        <Fact>
        Public Sub S3_StatusPoll_MatterWithNoResponsibleLawyer_StillPostsTheTransaction()
            AddSentFax("{job8", "", 0)
            Exec("alter table matters modify responsiblelawyer varchar(50) null")
            Exec("insert into matters (matter_id, filenumber, responsiblelawyer, subbillingcode) values (7, 'F-7', NULL, 'SUB')")
            Exec("insert into transactiontypes (autoposttype, description, rate, type, billingcode, subbillingcode) values (9, 'Fax', 1.50, 'FX', 'B1', 'SUB')")
            Drop("{job8.jobid", "18")
            Drop("q18.done", "")
            Start()

            Elapse("tmrcheckoutgoingstatus")

            ' concat_ws skips NULL arguments, so the empty field between the pipes shows the
            ' lawyer was stored as an empty string rather than NULL, and the charge is still 3.00.
            Assert.Equal("F-7||3.00", Scalar("select concat_ws('|',filenumber,responsiblelawyer,charge) from transactions"))
        End Sub

        <Fact>
        Public Sub S3_StatusPoll_StatusFilesSetTheStatusText()
            Exec("insert into faxoutbox (hylafaxjobid) values ('21'), ('22'), ('23')")
            ' state:6 with npages and totpages gives In Progress 1 of 3 Pages, state:7 gives Call
            ' Completed, and state:3 takes the text of its status line. The rows are read back in
            ' job id order 21, 22, 23.
            Drop("q21.sts", "state:6", "npages:1", "totpages:3")
            Drop("q22.sts", "state:7")
            Drop("q23.sts", "state:3", "status:Blocked by operator")
            Start()

            Elapse("tmrcheckoutgoingstatus")

            Assert.Equal({"In Progress 1 of 3 Pages", "Call Completed", "Blocked by operator"}, Rows("select status from faxoutbox order by hylafaxjobid"))
            Assert.Empty(QueuedFiles("*.sts"))
        End Sub

        <Fact>
        Public Sub S3_StatusPoll_FailFileMarksTheFaxFailed()
            AddSentFax("{job2", "24", 0)
            ' A .fail file sets failed to 1, leaves sent at 0, and prefixes its status line with
            ' Failed.
            Drop("q24.fail", "state:8", "status:Busy signal")
            Start()

            Elapse("tmrcheckoutgoingstatus")

            Assert.Equal("1|0|Failed Busy signal", Scalar("select concat(failed,'|',sent,'|',status) from faxoutbox"))
            Assert.Empty(QueuedFiles("*.fail"))
        End Sub

        <Fact>
        Public Sub S3_StatusPoll_ReceivedFaxGetsARowWithTheCsidOfItsPort()
            Exec("update hylafaxportcsids set port1='FIRST LINE', port2='SECOND LINE'")
            MakePdf(ApplianceQueue & "fax000001.pdf", 3)
            ' The .recv lines are the sender's number, the modem device, an ignored line and the
            ' end time as MM/dd/yy HH:mm. Device ttyACM1 takes the CSID stored for port2, the page
            ' count comes from the three-page PDF beside it, and the time is stored as a full date
            ' and time.
            Drop("fax000001.recv", "5551112222", "ttyACM1", "unused", "12/14/26 09:30")
            Start()

            Elapse("tmrcheckoutgoingstatus")

            Assert.Equal("ttyACM1|5551112222|SECOND LINE|2026-12-14 09:30:00|3", Scalar("select concat_ws('|',deviceid,tsid,csid,transmissionend,pages) from faxinbox"))
            Dim received As String = Scalar("select faxfinaltifpathfilename from faxinbox")
            ' The PDF is moved into the inbox folder and stored under the service's backslash
            ' path, and every appliance file for that fax is deleted.
            Assert.StartsWith(StrSynergyDataDirectory & "Fax\FaxInbox\", received)
            Assert.Single(Directory.GetFiles(DataFolder & "Fax/FaxInbox"))
            Assert.Empty(QueuedFiles("fax000001.*"))
        End Sub

        <Fact>
        Public Sub S3_StatusPoll_RestartMarkerUploadsThePortSettingsAgain()
            Start()
            ' Set after Start, so only the marker file can cause the upload asserted below.
            Exec("update hylafaxoutgoingports set uploaded=1")
            Drop("hylafax.restarted", "")

            Elapse("tmrcheckoutgoingstatus")

            Assert.False(File.Exists(ApplianceQueue & "hylafax.restarted"))
            Assert.Contains("/usr/sbin/faxstate -s R ttyS0", QueuedText("*.cmd"))
            Assert.Equal(1, CInt(Scalar("select uploaded from hylafaxoutgoingports")))
        End Sub

        <Fact>
        Public Sub S4_SentNotification_MailsTheSenderWithThePdf()
            ' A sent row whose notification is still due gets one mail to the sender's stored
            ' address, with the PDF attached because Reset enables attachments, and
            ' sentnotification becomes 1.
            AddSentFax("{job3", "25", 1)
            Start()

            Elapse("tmrsentnotifications")

            Dim mail As String = Assert.Single(Mails())
            Assert.Contains("Subject: Fax to 5559999 Matter F-7 completed", mail)
            Assert.Contains("To: alice@localhost", mail)
            Assert.Contains("{job3.pdf", mail)
            Assert.Equal(1, CInt(Scalar("select sentnotification from faxoutbox")))
        End Sub

        <Fact>
        Public Sub S4_SentNotification_UserWithNoAddress_GetsNoMailMeantForAnother()
            AddSentFax("{job9", "29", 1)
            ' This second row's user has no users row and so no address. The single mail belongs
            ' to the first row, yet both rows end up marked as notified.
            Exec("insert into faxoutbox (faxjobid, hylafaxjobid, datetime, sent, userid, recipientnumber, caseid, filenumber) values ('{job10', '30', now() + interval 1 minute, 1, 'carol', '5557777', 7, 'F-9')")
            Start()

            Elapse("tmrsentnotifications")

            Assert.DoesNotContain("Matter F-9", Assert.Single(Mails()))
            Assert.Equal({"1", "1"}, Rows("select sentnotification from faxoutbox"))
        End Sub

        <Fact>
        Public Sub S4_SentNotification_WithoutAttachmentsSetting_SendsNoPdf()
            ' With attachments switched off, the mail carries no PDF, and the row is still marked
            ' as notified.
            Exec("update firmdetails set sendattachmentwithnotifications=0")
            AddSentFax("{job4", "26", 1)
            Start()

            Elapse("tmrsentnotifications")

            Assert.DoesNotContain("{job4.pdf", Assert.Single(Mails()))
            Assert.Equal(1, CInt(Scalar("select sentnotification from faxoutbox")))
        End Sub

        <Fact>
        Public Sub S5_NotSentNotification_MailsAfterThirtyMinutes()
            AddSentFax("{job5", "27", 0)
            Exec("insert into faxoutbox (faxjobid, datetime, userid, recipientnumber, caseid, filenumber) values ('{job6', now() - interval 5 minute, 'alice', '5558888', 7, 'F-8')")
            ' The first row is now 31 minutes old and still unsent, while the second is only 5
            ' minutes old, so only the first crosses the thirty-minute limit. Rows are read in job
            ' id order, so the first flag belongs to the old row.
            Exec("update faxoutbox set datetime = now() - interval 31 minute where faxjobid='{job5'")
            Start()

            Elapse("tmrcheckfaxtrouble")

            Assert.Contains("Subject: Fax NOT SENT to 5559999 Matter F-7", Assert.Single(Mails()))
            Assert.Equal({"1", "0"}, Rows("select troublenotification from faxoutbox order by faxjobid"))
        End Sub

        <Fact>
        Public Sub S6_CommandQueue_UploadsEachCommandAndDeletesIt()
            Start()
            ' These are queued after Start, which has already queued the hosts move. Each row is
            ' uploaded as a separate .cmd file holding exactly its text and is then deleted from
            ' the table.
            Exec("insert into hylafaxcommandqueue (faxcommand) values ('echo one'), ('echo two')")

            Elapse("tmrcheckhylafaxcommands")

            Assert.Empty(Rows("select faxcommand from hylafaxcommandqueue"))
            Dim uploaded = QueuedFiles("*.cmd").Select(Function(f) File.ReadAllText(f)).ToList()
            Assert.Contains("echo one", uploaded)
            Assert.Contains("echo two", uploaded)
            Assert.Contains("mv -f /home/sf/synergyfaxq/hosts /etc/hosts" & vbCrLf, uploaded)
        End Sub

        <Fact>
        Public Sub S7_PortStatusRefresh_MarksThePortSettingsForUpload()
            Start()
            ' The refresh must set this back to 0, marking the port settings for upload again.
            Exec("update hylafaxoutgoingports set uploaded=1")

            Elapse("tmrrefreshportstatus")

            Assert.Equal(0, CInt(Scalar("select uploaded from hylafaxoutgoingports")))
        End Sub

        <Fact>
        Public Sub RefusedLicence_StatusPollAndMailStopAtTheCheckAndChangeNothing()
            ' Turned off before Start, so every Chilkat call in the service fails its licence
            ' check.
            Chilkat.Licence.Granted = False
            AddSentFax("{job7", "28", 1)
            Drop("q28.done", "")
            ' MONO_EVENTLOG_TYPE has the form local:folder, which selects Mono's file-backed event
            ' log. Log files are counted before the run so the entries it writes can be picked
            ' out; the variable must be set, or Substring fails.
            Dim logged As String = Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE").Substring("local:".Length)
            Dim before As Integer = Directory.GetFiles(logged, "*.log", SearchOption.AllDirectories).Length
            Start()

            Elapse("tmrcheckoutgoingstatus")
            Elapse("tmrsentnotifications")

            ' Nothing has moved: the done file stays, no hosts file was uploaded, the row is
            ' neither completed nor notified, and no mail exists.
            Assert.True(File.Exists(ApplianceQueue & "q28.done"))
            Assert.False(File.Exists(ApplianceQueue & "hosts"))
            Assert.Equal("0|28|0", Scalar("select concat(status='Call Completed','|',hylafaxjobid,'|',sentnotification) from faxoutbox"))
            Assert.Empty(Mails())
            Dim entries = Directory.GetFiles(logged, "*.log", SearchOption.AllDirectories).OrderBy(Function(f) File.GetLastWriteTime(f)).Skip(before)
            ' One of the log files written during the run holds the refusal text the Chilkat stub
            ' puts in LastErrorText.
            Assert.Contains(entries, Function(f) File.ReadAllText(f).Contains("UnlockComponent: the unlock code was refused"))
        End Sub
    End Class
End Namespace
