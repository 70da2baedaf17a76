Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports GalnoRen

Namespace Window
    ''' <summary>
    ''' The Fax Appliance Setup window and its Database Host dialog, opened as the program opens
    ''' them, against the zalnodor database. Run under a display.
    ''' </summary>
    Public Class WindowTests
        Implements IDisposable

        ''' <summary>
        ''' Every form opened by a test, so that Dispose can release each of them even when an
        ''' assertion fails partway through a test.
        ''' </summary>
        Private ReadOnly Opened As New List(Of Form)

        ''' <summary>
        ''' xUnit builds a new instance for each test, so Reset runs before every test and no test
        ''' depends on the order in which the tests run.
        ''' </summary>
        Public Sub New()
            Reset()
        End Sub

        ''' <summary>
        ''' xUnit calls this after each test. A Database Host dialog that is still open is added to
        ''' the list, so it is disposed along with the setup windows. The global is then cleared so
        ''' the next test starts with no dialog.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If fdbhost IsNot Nothing Then Opened.Add(fdbhost)
            For Each form In Opened
                form.Dispose()
            Next
            fdbhost = Nothing
        End Sub

        ''' <summary>
        ''' Shows a new setup window the way the program does, then pumps the message queue so the
        ''' window's load work, including any Database Host dialog it opens, has finished before the
        ''' test reads its controls.
        ''' </summary>
        Private Function Open() As faxappliancesetup
            Dim window As New faxappliancesetup
            Opened.Add(window)
            window.Show()
            Application.DoEvents()
            Return window
        End Function

        ''' <summary>
        ''' Runs the action and closes each message box it shows; returns what the boxes said.
        ''' </summary>
        Private Function Answered(ByVal action As Action) As List(Of String)
            ' Collects the text of every message box closed while the action runs, in the order
            ' the boxes are closed.
            Dim said As New List(Of String)
            ' A Windows Forms timer ticks on the UI thread. A message box's modal loop keeps
            ' pumping messages, so the tick handler still runs while the action is blocked inside
            ' that box.
            Dim closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        ' Message boxes are found by their form's type name.
                                        ' ToList takes a snapshot first, because closing a box
                                        ' changes Application.OpenForms while the loop walks it.
                                        For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                            ' The box's text is read from its private string
                                            ' fields by reflection and joined with spaces. Tests
                                            ' therefore match on Contains and never on the exact
                                            ' text.
                                            said.Add(String.Join(" ", box.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box))))
                                            box.Close()
                                        Next
                                    End Sub
            closer.Start()
            action()
            ' Disposing the timer stops it, so it cannot close forms that a later step opens.
            closer.Dispose()
            Return said
        End Function

        <Fact>
        Public Sub A1_Open_ShowsTheStoredSettingsAndEnablesTheLayoutsControls()
            ' Stores a two-port layout, so the window should enable the port 2 controls and
            ' disable those for port 3 and above.
            Exec("update firmdetails set faxappliancehost='10.0.0.9', faxapplianceportconfiguration='2 Port'")
            Exec("update hylafaxportcsids set port1='CSID ONE', port2='CSID TWO'")
            Exec("update hylafaxoutgoingports set port1=0, port2=1, port1priority=3, port2priority=4, senderid='FIRM'")

            Dim window = Open()

            Assert.Null(fdbhost)
            Assert.Equal("10.0.0.9", window.txthostname.Text)
            Assert.Equal("2 Port", window.cmbfaxapplianceconfiguration.Text)
            Assert.Equal({"CSID ONE", "CSID TWO"}, {window.txtcsidport1.Text, window.txtcsidport2.Text})
            ' Outgoing flags 0 and 1 load as an unchecked and a checked box.
            Assert.Equal({False, True}, {window.CheckBox1.Checked, window.CheckBox2.Checked})
            Assert.Equal({3D, 4D}, {window.NumericUpDown1.Value, window.NumericUpDown2.Value})
            Assert.Equal("FIRM", window.txtsenderid.Text)
            Assert.True(window.txtcsidport2.Enabled AndAlso window.CheckBox2.Enabled AndAlso window.NumericUpDown2.Enabled)
            Assert.False(window.txtcsidport3.Enabled OrElse window.CheckBox3.Enabled OrElse window.NumericUpDown3.Enabled)
        End Sub

        <Fact>
        Public Sub A1_Open_WithNoApplianceHost_StillLoadsThePorts()
            ' The column must allow NULL before a NULL host can be stored. The window then shows
            ' an empty host name and still loads the port CSIDs.
            Exec("alter table firmdetails modify faxappliancehost varchar(255) null")
            Exec("update firmdetails set faxappliancehost=NULL, faxapplianceportconfiguration='2 Port'")
            Exec("update hylafaxportcsids set port2='CSID TWO'")

            Dim window = Open()

            Assert.Equal("", window.txthostname.Text)
            Assert.Equal("CSID TWO", window.txtcsidport2.Text)
            Assert.True(window.txtcsidport2.Enabled)
        End Sub

        <Fact>
        Public Sub A1_Open_WithNoStoredLogin_OpensTheDialogAndStoresTheDefaultLogin()
            ' Clears the stored database login, so opening the window must raise the Database Host
            ' dialog.
            StoreDatabaseLogin(Nothing)

            Open()

            Assert.NotNull(fdbhost)
            Assert.True(fdbhost.Visible)
            Assert.Equal("", fdbhost.txtdbhost.Text)
            ' The default username and password are stored base64-encoded as soon as the dialog
            ' opens. The hostname is written only when OK is pressed.
            Assert.Equal("sm", base64Decode(Stored("MySQL Username")))
            Assert.Equal("CHANGE_ME_DB_PASSWORD", base64Decode(Stored("MySQL Password")))
            Assert.Null(Stored("MySQL Hostname"))
        End Sub

        <Fact>
        Public Sub A2_DatabaseHostOk_StoresTheLoginAndLoadsTheWindow()
            StoreDatabaseLogin(Nothing)
            Dim window = Open()
            fdbhost.txtdbhost.Text = "localhost"
            fdbhost.txtMySQLPort.Text = "3306"
            fdbhost.txtusername.Text = "sm"
            fdbhost.txtpassword.Text = DatabasePassword

            ' Pressing OK shows a message box, so the click goes through Answered, or the test
            ' would block on that box.
            Dim said = Answered(Sub() fdbhost.btnok.PerformClick())

            Assert.Contains(said, Function(s) s.Contains("restart the 'ZalnoDor Fax Service'"))
            Assert.Null(fdbhost)
            ' Hostname and port are stored as plain text, while the username and password are
            ' stored base64-encoded.
            Assert.Equal("localhost", Stored("MySQL Hostname"))
            Assert.Equal("3306", Stored("MySQL Port"))
            Assert.Equal(base64Encode("sm"), Stored("MySQL Username"))
            Assert.Equal(base64Encode(DatabasePassword), Stored("MySQL Password"))
            ' After OK the window loads from the database, which still holds the settings that
            ' Reset stored.
            Assert.Equal("127.0.0.1", window.txthostname.Text)
            Assert.Equal("4 Port", window.cmbfaxapplianceconfiguration.Text)

            ' Now that a login is stored, a second window opens without the dialog.
            Open()
            Assert.Null(fdbhost)
        End Sub

        <Fact>
        Public Sub A2_DatabaseHostCancel_ClosesTheDialogAndStoresNothing()
            StoreDatabaseLogin(Nothing)
            Open()
            ' The reference is kept here because Cancel clears the global that points at the
            ' dialog.
            Dim dialog = fdbhost
            dialog.txtdbhost.Text = "elsewhere"

            dialog.btncancel.PerformClick()

            Assert.Null(fdbhost)
            ' The dialog may be either disposed or only hidden.
            Assert.True(dialog.IsDisposed OrElse Not dialog.Visible)
            Assert.Null(Stored("MySQL Hostname"))
        End Sub

        <Fact>
        Public Sub A3_Ok_SavesTheSettingsAndQueuesTheNewLayoutBeforeTheRestart()
            Dim window = Open()
            window.txthostname.Text = "10.1.1.1"
            window.cmbfaxapplianceconfiguration.Text = "8 Port"
            window.txtcsidport8.Text = "LAST PORT"
            window.CheckBox8.Checked = True
            window.NumericUpDown8.Value = 2
            window.txtsenderid.Text = "SENDER"

            window.btnok.PerformClick()

            ' Several columns are joined with '|', so one scalar query checks them all.
            Assert.Equal("10.1.1.1|8 Port", Scalar("select concat(faxappliancehost,'|',faxapplianceportconfiguration) from firmdetails"))
            Assert.Equal("LAST PORT", Scalar("select port8 from hylafaxportcsids"))
            ' A checked box is stored as 1, and the row's uploaded flag is reset to 0.
            Assert.Equal("1|2|SENDER|0", Scalar("select concat(port8,'|',port8priority,'|',senderid,'|',uploaded) from hylafaxoutgoingports"))
            ' Changing the layout queues the port script with the new port count, then a reboot.
            ' Ordering by id proves the script is queued before the reboot.
            Assert.Equal({"synergyfaxsetports.sh 8" & vbCrLf, "shutdown -r now" & vbCrLf}, Rows("select faxcommand from hylafaxcommandqueue order by id"))
        End Sub

        <Fact>
        Public Sub A3_Ok_WithTheSameLayout_QueuesNoCommand()
            Dim window = Open()
            window.txtcsidport1.Text = "CHANGED"

            ' The layout is left as loaded, so only the CSID is saved and no command is queued.
            window.btnok.PerformClick()

            Assert.Equal("CHANGED", Scalar("select port1 from hylafaxportcsids"))
            Assert.Empty(Rows("select faxcommand from hylafaxcommandqueue"))
        End Sub

        <Fact>
        Public Sub A3_Ok_WithFiveOrSixUsbPorts_ClearsTheOutgoingFlagsOfPortsSevenAndEight()
            For Each chosen In {"5 Port USB", "6 Port USB"}
                ' Both flags are set again on each pass, so each USB layout must clear them
                ' itself.
                Exec("update hylafaxoutgoingports set port7=1, port8=1")
                Dim window = Open()
                window.cmbfaxapplianceconfiguration.Text = chosen

                window.btnok.PerformClick()

                Assert.Equal(chosen & "|0|0", Scalar("select concat(faxapplianceportconfiguration,'|',port7,'|',port8) from firmdetails, hylafaxoutgoingports"))
            Next
        End Sub

        <Fact>
        Public Sub A3_Ok_WhenTheDatabaseIsDown_ShowsTheErrorAndKeepsTheWindowOpen()
            Dim window = Open()
            window.txthostname.Text = "10.3.3.3"
            ' Port 1 makes the connection fail. pooling=false makes sure no pooled connection from
            ' earlier steps is reused.
            MySQLMasterConnectionString = "pooling=false; User=sm; Host=127.0.0.1; Port=1; Database=zalnodor; Password=" & DatabasePassword

            Dim said = Answered(Sub() window.btnok.PerformClick())

            Assert.Contains(said, Function(s) s.Contains("Unable to connect"))
            Assert.True(window.Visible)
            ' The failed save left the stored host unchanged.
            Assert.Equal("127.0.0.1", Scalar("select faxappliancehost from firmdetails"))
        End Sub

        <Fact>
        Public Sub A4_RestartAndShutdown_QueueTheirCommands()
            Dim window = Open()

            window.btnrestartappliance.PerformClick()
            window.btnshutdownappliance.PerformClick()

            ' The two commands appear in click order, restart first.
            Assert.Equal({"shutdown -r now" & vbCrLf, "shutdown -h now" & vbCrLf}, Rows("select faxcommand from hylafaxcommandqueue order by id"))
        End Sub

        <Fact>
        Public Sub A5_EachLayout_EnablesExactlyItsPorts()
            Dim window = Open()
            ' Each layout name is mapped to the number of ports it enables. For example, with "3
            ' Port USB", ports 2 and 3 must be enabled and ports 4 to 8 disabled.
            Dim layouts As New Dictionary(Of String, Integer) From {{"1 Port", 1}, {"2 Port", 2}, {"4 Port", 4}, {"8 Port", 8}, {"1 Port USB", 1}, {"2 Port USB", 2}, {"3 Port USB", 3}, {"4 Port USB", 4}, {"5 Port USB", 5}, {"6 Port USB", 6}}
            For Each chosen In layouts
                window.cmbfaxapplianceconfiguration.Text = chosen.Key
                ' Port 1 is not checked here. Ports 2 to 8 are looked up by name across all nested
                ' containers.
                For port As Integer = 2 To 8
                    For Each name In {"txtcsidport", "CheckBox", "NumericUpDown"}
                        Assert.True(window.Controls.Find(name & port, True)(0).Enabled = (port <= chosen.Value), chosen.Key & ": " & name & port)
                    Next
                Next
            Next
        End Sub

        <Fact>
        Public Sub A6_SaveToUsbKey_WritesTheNetworkFileToTheDrive()
            ' A folder created under DataFolder is given to the window as the drive path.
            Dim drive As String = Directory.CreateDirectory(DataFolder & "usb").FullName
            Dim window = Open()
            window.driveslist.Text = drive

            ' The first radio button writes the DHCP form of the network file.
            window.RadioButton1.Checked = True
            window.btnsaveconfigtousbkey.PerformClick()
            Assert.Equal("DEVICE = eth0" & vbCrLf & "BOOTPROTO = dhcp" & vbCrLf & "NM_CONTROLLED = yes" & vbCrLf & "ONBOOT = yes" & vbCrLf, File.ReadAllText(drive & "/ifcfg-eth0"))

            ' The second radio button writes the static form. Only its start and end are compared,
            ' so the lines between them are not pinned down.
            window.RadioButton2.Checked = True
            window.txtipaddress.Text = "10.2.2.2"
            window.txtdns2.Text = "10.2.2.9"
            window.btnsaveconfigtousbkey.PerformClick()
            Dim written As String = File.ReadAllText(drive & "/ifcfg-eth0")
            Assert.StartsWith("DEVICE = eth0" & vbCrLf & "Type = Ethernet" & vbCrLf & "BOOTPROTO=static" & vbCrLf & "ONBOOT = yes" & vbCrLf & "IPADDR=10.2.2.2" & vbCrLf, written)
            Assert.EndsWith("DNS2=10.2.2.9" & vbCrLf & "USERCTL = yes" & vbCrLf, written)
        End Sub

        <Fact>
        Public Sub A6_SaveToUsbKey_WithNoDrive_IsRefusedWithAMessage()
            Dim window = Open()
            window.driveslist.Text = ""
            ' Counting the files in the startup folder shows that a blank drive does not send the
            ' file there.
            Dim before As Integer = Directory.GetFiles(Application.StartupPath).Length

            Dim said = Answered(Sub() window.btnsaveconfigtousbkey.PerformClick())

            Assert.Contains(said, Function(s) s.Contains("Select Drive to save to first!"))
            Assert.Equal(before, Directory.GetFiles(Application.StartupPath).Length)
        End Sub

        <Fact>
        Public Sub A7_StartAndStopService_RunTheServiceWithMonoService()
            Const Lock As String = "/tmp/zalnodorfaxservice.lock"
            ' The service binaries are found relative to the test assembly's folder.
            Dim serviceFolder As String = Path.GetFullPath(Path.GetDirectoryName(GetType(WindowTests).Assembly.Location) & "/../../../../002_ZalnoDorFaxService/src/bin/Debug/net48/")
            Dim window = Open()
            ' The column is dropped and the marker file deleted first, so their return can only
            ' come from the service started by this test.
            Exec("alter table settings drop column if exists faxenabled")
            File.Delete(serviceFolder & "lastfaxin.dat")

            window.btnservicestart.PerformClick()
            Try
                ' Polls until the service has recreated the column, up to the given limit.
                Assert.True(Until(Function() Scalar("select count(*) from information_schema.columns where table_name='settings' and column_name='faxenabled'") = 1, 60))
                Assert.True(File.Exists(serviceFolder & "lastfaxin.dat"))
                ' The lock file holds the service's process id. A matching /proc entry shows the
                ' process is running.
                Dim pid As String = File.ReadAllText(Lock).Trim()
                Assert.True(Directory.Exists("/proc/" & pid))

                window.btnservicestop.PerformClick()
                Assert.True(Until(Function() Not Directory.Exists("/proc/" & pid), 30))
            Finally
                ' If the lock file still exists, the process is killed, so a failed assertion does
                ' not leave the service running for later tests.
                If File.Exists(Lock) Then Shell("kill " & File.ReadAllText(Lock).Trim())
            End Try
        End Sub
    End Class
End Namespace
