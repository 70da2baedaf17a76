' Manages a fax appliance's settings held in the master MySQL database. On load it resolves the
' database host and credentials from the registry, lists local drives, and reads the appliance
' host, port layout, per-port CSIDs and outgoing-port flags into the form. The chosen port layout
' decides which per-port controls are enabled and how many ports are written back on save. Other
' appliance actions are carried out by inserting shell command lines into a command-queue table
' rather than contacting the appliance directly. A network config file can also be written to a
' chosen drive, and the local Windows service can be started or stopped.
Imports System.IO
Imports Microsoft.Win32

Namespace GalnoRen
Public Class faxappliancesetup
    ''' <summary>
    ''' Port layout text as read from firmdetails at load time; on OK it is compared with the combo
    ''' box so the set-ports and restart commands are queued only when the layout was changed.
    ''' </summary>
    Private StrCurrentPortConfig As String

    ''' <summary>
    ''' True when the registry already held a database host at load; only then does Load build the
    ''' connection string and read the database settings itself.
    ''' </summary>
    Private BolStarted As Boolean

    ''' <summary>
    ''' Runs the start-up sequence: host lookup, credential lookup with defaults written back,
    ''' connection string, drive list, then the three database reads, with control enabling applied
    ''' between the first read and the CSID and port reads.
    ''' </summary>
    Private Sub faxappliancesetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Publishes this form through the shared fmain variable so other code can reach it.
        fmain = Me

        ' Trailing backslash lets callers append a file name directly to AppPath.
        AppPath = Application.StartupPath & "\"

        ' An empty host means no database is configured yet, so the host dialog is shown instead
        ' of building a connection string.
        MySQLHostname = GetDBHost()
        If MySQLHostname = "" Then
            BolStarted = False
            ' Reuses an existing dbhost instance rather than opening a second one.
            If fdbhost Is Nothing Then
                fdbhost = New dbhost
            End If
            fdbhost.Show()
            fdbhost.Activate()
        Else
            BolStarted = True
        End If

        ' The username is kept in the registry in encoded form and decoded here; an empty default
        ' is passed when the value is missing.
        StrEncryptedUsername = RegValue(RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Username", "")
        MySQLUsername = encryption.base64Decode(StrEncryptedUsername)

        ' When decoding yields Nothing, a default username is encoded and written back so later
        ' starts find a stored value.
        If MySQLUsername Is Nothing Then
            MySQLUsername = "sm"
            StrEncryptedUsername = encryption.base64Encode(MySQLUsername)
            WriteToRegistry(RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Username", StrEncryptedUsername)
        End If

        ' Same encoded registry scheme as the username, under the password value name.
        StrEncryptedPassword = RegValue(RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Password", "")
        MySQLPassword = encryption.base64Decode(StrEncryptedPassword)

        ' Mirrors the username fallback: a default password is encoded and persisted when decoding
        ' yields Nothing.
        If MySQLPassword Is Nothing Then
            MySQLPassword = "CHANGE_ME_DB_PASSWORD"
            StrEncryptedPassword = encryption.base64Encode(MySQLPassword)
            WriteToRegistry(RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Password", StrEncryptedPassword)
        End If


        ' pooling=false makes each connection opened below a fresh physical connection that closes
        ' fully with cn.Close.
        If BolStarted = True Then
            MySQLMasterConnectionString = "pooling=false; User=" & MySQLUsername & "; Host=" & MySQLHostname & "; Port=" & MySQLPort & "; Database=" & MasterDatabaseDatabase & "; Password=" & MySQLPassword

            ' Both settings loaders depend on MySQLMasterConnectionString, so they must follow the
            ' line above.
            GetDBSettings()
            GetSynergyDataDirectorySettings()
        End If


        Dim letters_ As String()
        ' GetLogicalDrives returns root paths such as "C:\", which become the choices for the
        ' config-file target.
        letters_ = Directory.GetLogicalDrives()
        Dim letter_ As String

        ' Cleared first so the list holds each drive once even if the form loads again.
        driveslist.Items.Clear()

        For Each letter_ In letters_
            driveslist.Items.Add(letter_)
        Next

        Dim strsql As String
        ' firmdetails is read as a single settings row: only the first row returned is used.
        strsql = "select faxappliancehost,faxapplianceportconfiguration from firmdetails"
        Dim cn As New MySql.Data.MySqlClient.MySqlConnection(MySQLMasterConnectionString)
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(strsql, cn)
        Dim myreader As MySql.Data.MySqlClient.MySqlDataReader

        Try
            cn.Open()
            myreader = cmd.ExecuteReader
            ' When the table has no rows the text boxes keep their designer values and
            ' StrCurrentPortConfig stays Nothing.
            If myreader.Read Then
                ' Item returns Object; appending "" turns it into text for the controls.
                txthostname.Text = myreader.Item(0) & ""
                cmbfaxapplianceconfiguration.Text = myreader.Item(1) & ""
                ' Remembered so btnok_Click can tell whether the user changed the layout.
                StrCurrentPortConfig = myreader.Item(1) & ""
            End If
            myreader.Close()
            cn.Close()
        Catch myerror As MySql.Data.MySqlClient.MySqlException
        End Try

        ' Enabling must follow the layout assignment above, because Setusablecontrols reads
        ' cmbfaxapplianceconfiguration.Text; the explicit call does not depend on the Text
        ' assignment raising SelectedIndexChanged.
        Setusablecontrols()
        LoadPortCSIDs()
        LoadOutgoingports()
    End Sub

    ''' <summary>
    ''' Performs the database part of Load for the case where Load found no host: it builds the
    ''' connection string from the current host and credentials, then repeats the drive list,
    ''' settings read, control enabling and port loads in the same order.
    ''' </summary>
    Public Sub AfterStarted()
        MySQLMasterConnectionString = "pooling=false; User=" & MySQLUsername & "; Host=" & MySQLHostname & "; Port=" & MySQLPort & "; Database=" & MasterDatabaseDatabase & "; Password=" & MySQLPassword

        GetDBSettings()


        Dim letters_ As String()
        letters_ = Directory.GetLogicalDrives()
        Dim letter_ As String

        driveslist.Items.Clear()

        For Each letter_ In letters_
            driveslist.Items.Add(letter_)
        Next

        Dim strsql As String
        strsql = "select faxappliancehost,faxapplianceportconfiguration from firmdetails"
        Dim cn As New MySql.Data.MySqlClient.MySqlConnection(MySQLMasterConnectionString)
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(strsql, cn)
        Dim myreader As MySql.Data.MySqlClient.MySqlDataReader

        Try
            cn.Open()
            myreader = cmd.ExecuteReader
            If myreader.Read Then
                txthostname.Text = myreader.Item(0) & ""
                cmbfaxapplianceconfiguration.Text = myreader.Item(1) & ""
                StrCurrentPortConfig = myreader.Item(1) & ""
            End If
            myreader.Close()
            cn.Close()
        Catch myerror As MySql.Data.MySqlClient.MySqlException
        End Try

        Setusablecontrols()
        LoadPortCSIDs()
        LoadOutgoingports()
    End Sub

    Private Sub LoadOutgoingports()
        Dim strsql As String
        ' Column layout: ordinals 0–7 are the eight outgoing-port flags, 8–15 the matching
        ' priorities, and 16 the sender id.
        strsql = "select port1,port2,port3,port4,port5,port6,port7,port8,port1priority,port2priority,port3priority,port4priority,port5priority,port6priority,port7priority,port8priority,senderid from hylafaxoutgoingports"
        Dim cn As New MySql.Data.MySqlClient.MySqlConnection(MySQLMasterConnectionString)
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(strsql, cn)
        Dim myreader As MySql.Data.MySqlClient.MySqlDataReader

        Try
            cn.Open()
            myreader = cmd.ExecuteReader
            If myreader.Read Then
                ' GetBoolean maps the stored flag onto the tick state; SaveOutgoingPorts writes it
                ' back as 1 or 0.
                CheckBox1.Checked = myreader.GetBoolean(0)
                CheckBox2.Checked = myreader.GetBoolean(1)
                CheckBox3.Checked = myreader.GetBoolean(2)
                CheckBox4.Checked = myreader.GetBoolean(3)
                CheckBox5.Checked = myreader.GetBoolean(4)
                CheckBox6.Checked = myreader.GetBoolean(5)
                CheckBox7.Checked = myreader.GetBoolean(6)
                CheckBox8.Checked = myreader.GetBoolean(7)
                ' Each stored priority must fall within its control's Minimum..Maximum, since
                ' assigning Value outside that range throws ArgumentOutOfRangeException, which is
                ' not a MySqlException.
                NumericUpDown1.Value = myreader.GetInt32(8)
                NumericUpDown2.Value = myreader.GetInt32(9)
                NumericUpDown3.Value = myreader.GetInt32(10)
                NumericUpDown4.Value = myreader.GetInt32(11)
                NumericUpDown5.Value = myreader.GetInt32(12)
                NumericUpDown6.Value = myreader.GetInt32(13)
                NumericUpDown7.Value = myreader.GetInt32(14)
                NumericUpDown8.Value = myreader.GetInt32(15)
                ' GetString throws on a NULL column, so the sender id column is expected to hold
                ' text.
                txtsenderid.Text = myreader.GetString(16) & ""
            End If
            myreader.Close()
            cn.Close()
        Catch myerror As MySql.Data.MySqlClient.MySqlException
        End Try
    End Sub

    ''' <summary>
    ''' Fills the eight CSID text boxes from the single row of the CSID table; a MySqlException
    ''' leaves them unchanged.
    ''' </summary>
    Private Sub LoadPortCSIDs()
        Dim strsql As String
        strsql = "select port1,port2,port3,port4,port5,port6,port7,port8 from hylafaxportcsids"
        Dim cn As New MySql.Data.MySqlClient.MySqlConnection(MySQLMasterConnectionString)
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(strsql, cn)
        Dim myreader As MySql.Data.MySqlClient.MySqlDataReader

        Try
            cn.Open()
            myreader = cmd.ExecuteReader
            If myreader.Read Then
                ' Boxes for ports beyond the layout are filled too; Setusablecontrols only
                ' disables them.
                txtcsidport1.Text = myreader.GetString(0) & ""
                txtcsidport2.Text = myreader.GetString(1) & ""
                txtcsidport3.Text = myreader.GetString(2) & ""
                txtcsidport4.Text = myreader.GetString(3) & ""
                txtcsidport5.Text = myreader.GetString(4) & ""
                txtcsidport6.Text = myreader.GetString(5) & ""
                txtcsidport7.Text = myreader.GetString(6) & ""
                txtcsidport8.Text = myreader.GetString(7) & ""
            End If
            myreader.Close()
            cn.Close()
        Catch myerror As MySql.Data.MySqlClient.MySqlException
        End Try


    End Sub

    ''' <summary>
    ''' The save order is host and layout, then CSIDs, then outgoing ports, then any queued
    ''' commands. When the first step fails, its MySqlException is shown and the form stays open;
    ''' the later steps swallow their own.
    ''' </summary>
    Private Sub btnok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnok.Click
        Dim strsql As String
        ' The update has no WHERE clause, so every row of firmdetails receives the host and
        ' layout; the loaders only ever read the first row.
        strsql = "update firmdetails set faxappliancehost='" & Master_FilterSpecialDBchars(txthostname.Text) & "',faxapplianceportconfiguration='" & Master_FilterSpecialDBchars(cmbfaxapplianceconfiguration.Text) & "'"
        Dim cn As New MySql.Data.MySqlClient.MySqlConnection(MySQLMasterConnectionString)
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(strsql, cn)
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
            cn.Close()
        Catch myerror As MySql.Data.MySqlClient.MySqlException
            MsgBox(myerror.Message)
            Exit Sub
        End Try

        ' Runs only after the firmdetails update succeeded; a failure there leaves the form open
        ' before these writes happen.
        SavePortCSIDs()
        SaveOutgoingPorts()

        ' Compares the live layout with the one loaded; an unchanged layout saves without queuing
        ' appliance commands.
        If StrCurrentPortConfig <> cmbfaxapplianceconfiguration.Text Then
            ' The port-count command is inserted before the reboot command, so it precedes it in
            ' the queue. Example: loaded "4 Port", now "8 Port" queues the set-ports script with
            ' 8, then the reboot line.
            SetNumberOfModems()
            RestartAppliance()
        End If

        ' The form closes after the queued commands, whether or not those inserts succeeded.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds one UPDATE for the outgoing-ports table from the tick boxes, priorities and sender
    ''' id, shaped by the selected layout, and clears the uploaded column to 0.
    ''' </summary>
    Private Sub SaveOutgoingPorts()
        Dim strsql As String = ""
        ' Each flag starts at 0 and becomes 1 only when its box is ticked, giving the integer form
        ' the SQL needs.
        Dim saveport1 As Integer = 0
        Dim saveport2 As Integer = 0
        Dim saveport3 As Integer = 0
        Dim saveport4 As Integer = 0
        Dim saveport5 As Integer = 0
        Dim saveport6 As Integer = 0
        Dim saveport7 As Integer = 0
        Dim saveport8 As Integer = 0

        If CheckBox1.Checked = True Then
            saveport1 = 1
        End If
        If CheckBox2.Checked = True Then
            saveport2 = 1
        End If
        If CheckBox3.Checked = True Then
            saveport3 = 1
        End If
        If CheckBox4.Checked = True Then
            saveport4 = 1
        End If
        If CheckBox5.Checked = True Then
            saveport5 = 1
        End If
        If CheckBox6.Checked = True Then
            saveport6 = 1
        End If
        If CheckBox7.Checked = True Then
            saveport7 = 1
        End If
        If CheckBox8.Checked = True Then
            saveport8 = 1
        End If

        ' Ports past the layout's count are forced to 0 whatever their boxes show. Example "2
        ' Port" with boxes 1 and 3 ticked: port1 = 1, port2 = 0, port3..port8 = 0, and only
        ' priorities 1 and 2 are written; the other priority columns keep their stored values.
        Select Case cmbfaxapplianceconfiguration.Text
            Case "1 Port"
                strsql = "update hylafaxoutgoingports set senderid='" & Master_FilterSpecialDBchars(txtsenderid.Text) & "',uploaded=0, port1priority = " & NumericUpDown1.Value & ", port1 = " & saveport1 & ", port2 = 0, port3 = 0, port4 = 0, port5 = 0, port6 = 0, port7 = 0, port8 = 0"
            Case "2 Port"
                strsql = "update hylafaxoutgoingports Set senderid='" & Master_FilterSpecialDBchars(txtsenderid.Text) & "',uploaded=0, port1priority = " & NumericUpDown1.Value & ", port2priority = " & NumericUpDown2.Value & ", port1 = " & saveport1 & ", port2 = " & saveport2 & ", port3 = 0, port4 = 0, port5 = 0, port6 = 0, port7 = 0, port8 = 0"
            Case "4 Port"
                strsql = "update hylafaxoutgoingports Set senderid='" & Master_FilterSpecialDBchars(txtsenderid.Text) & "',uploaded=0, port1priority = " & NumericUpDown1.Value & ", port2priority = " & NumericUpDown2.Value & ", port3priority = " & NumericUpDown3.Value & ", port4priority = " & NumericUpDown4.Value & ", port1 = " & saveport1 & ", port2 = " & saveport2 & ", port3 = " & saveport3 & ", port4 = " & saveport4 & ", port5 = 0, port6 = 0, port7 = 0, port8 = 0"
            Case "8 Port"
                strsql = "update hylafaxoutgoingports Set senderid='" & Master_FilterSpecialDBchars(txtsenderid.Text) & "',uploaded=0, port1priority = " & NumericUpDown1.Value & ", port2priority = " & NumericUpDown2.Value & ", port3priority = " & NumericUpDown3.Value & ", port4priority = " & NumericUpDown4.Value & ", port5priority = " & NumericUpDown5.Value & ", port6priority = " & NumericUpDown6.Value & ", port7priority = " & NumericUpDown7.Value & ", port8priority = " & NumericUpDown8.Value & ", port1 = " & saveport1 & ", port2 = " & saveport2 & ", port3 = " & saveport3 & ", port4 = " & saveport4 & ", port5 = " & saveport5 & ", port6 = " & saveport6 & ", port7 = " & saveport7 & ", port8 = " & saveport8 & ""
            ' Produces the same columns as the "1 Port" case.
            Case "1 Port USB"
                strsql = "update hylafaxoutgoingports Set senderid='" & Master_FilterSpecialDBchars(txtsenderid.Text) & "',uploaded=0, port1priority = " & NumericUpDown1.Value & ", port1 = " & saveport1 & ", port2 = 0, port3 = 0, port4 = 0, port5 = 0, port6 = 0, port7 = 0, port8 = 0"
            Case "2 Port USB"
                strsql = "update hylafaxoutgoingports Set senderid='" & Master_FilterSpecialDBchars(txtsenderid.Text) & "',uploaded=0, port1priority = " & NumericUpDown1.Value & ", port2priority = " & NumericUpDown2.Value & ", port1 = " & saveport1 & ", port2 = " & saveport2 & ", port3 = 0, port4 = 0, port5 = 0, port6 = 0, port7 = 0, port8 = 0"
            Case "3 Port USB"
                strsql = "update hylafaxoutgoingports Set senderid='" & Master_FilterSpecialDBchars(txtsenderid.Text) & "',uploaded=0, port1priority = " & NumericUpDown1.Value & ", port2priority = " & NumericUpDown2.Value & ", port3priority = " & NumericUpDown3.Value & ", port4priority = " & NumericUpDown4.Value & ", port1 = " & saveport1 & ", port2 = " & saveport2 & ", port3 = " & saveport3 & ", port4 = 0, port5 = 0, port6 = 0, port7 = 0, port8 = 0"
            Case "4 Port USB"
                strsql = "update hylafaxoutgoingports Set senderid='" & Master_FilterSpecialDBchars(txtsenderid.Text) & "',uploaded=0, port1priority = " & NumericUpDown1.Value & ", port2priority = " & NumericUpDown2.Value & ", port3priority = " & NumericUpDown3.Value & ", port4priority = " & NumericUpDown4.Value & ", port1 = " & saveport1 & ", port2 = " & saveport2 & ", port3 = " & saveport3 & ", port4 = " & saveport4 & ", port5 = 0, port6 = 0, port7 = 0, port8 = 0"
            Case "5 Port USB"
                strsql = "update hylafaxoutgoingports Set senderid='" & Master_FilterSpecialDBchars(txtsenderid.Text) & "',uploaded=0, port1priority = " & NumericUpDown1.Value & ", port2priority = " & NumericUpDown2.Value & ", port3priority = " & NumericUpDown3.Value & ", port4priority = " & NumericUpDown4.Value & ", port5priority = " & NumericUpDown5.Value & ", port6priority = " & NumericUpDown6.Value & ", port7priority = " & NumericUpDown7.Value & ", port8priority = " & NumericUpDown8.Value & ", port1 = " & saveport1 & ", port2 = " & saveport2 & ", port3 = " & saveport3 & ", port4 = " & saveport4 & ", port5 = " & saveport5 & ", port6 = 0, port7 = 0, port8 = 0"
            Case "6 Port USB"
                strsql = "update hylafaxoutgoingports Set senderid='" & Master_FilterSpecialDBchars(txtsenderid.Text) & "',uploaded=0, port1priority = " & NumericUpDown1.Value & ", port2priority = " & NumericUpDown2.Value & ", port3priority = " & NumericUpDown3.Value & ", port4priority = " & NumericUpDown4.Value & ", port5priority = " & NumericUpDown5.Value & ", port6priority = " & NumericUpDown6.Value & ", port7priority = " & NumericUpDown7.Value & ", port8priority = " & NumericUpDown8.Value & ", port1 = " & saveport1 & ", port2 = " & saveport2 & ", port3 = " & saveport3 & ", port4 = " & saveport4 & ", port5 = " & saveport5 & ", port6 = " & saveport6 & ", port7 = 0, port8 = 0"
        End Select
        ' If the layout text matches no case, strsql is still the empty string when the command
        ' runs.
        Dim cn As New MySql.Data.MySqlClient.MySqlConnection(MySQLMasterConnectionString)
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(strsql, cn)
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
            cn.Close()
        Catch myerror As MySql.Data.MySqlClient.MySqlException
        End Try
    End Sub

    ''' <summary>
    ''' Writes all eight CSIDs on every save, including those in disabled boxes, and clears the
    ''' uploaded column to 0.
    ''' </summary>
    Private Sub SavePortCSIDs()
        Dim strsql As String
        ' Each value passes through Master_FilterSpecialDBchars before being placed between quotes
        ' in the statement.
        strsql = "update hylafaxportcsids Set uploaded=0, port1 ='" & Master_FilterSpecialDBchars(txtcsidport1.Text) & "',port2='" & Master_FilterSpecialDBchars(txtcsidport2.Text) & "',port3='" & Master_FilterSpecialDBchars(txtcsidport3.Text) & "',port4='" & Master_FilterSpecialDBchars(txtcsidport4.Text) & "',port5='" & Master_FilterSpecialDBchars(txtcsidport5.Text) & "',port6='" & Master_FilterSpecialDBchars(txtcsidport6.Text) & "',port7='" & Master_FilterSpecialDBchars(txtcsidport7.Text) & "',port8='" & Master_FilterSpecialDBchars(txtcsidport8.Text) & "'"
        Dim cn As New MySql.Data.MySqlClient.MySqlConnection(MySQLMasterConnectionString)
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(strsql, cn)
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
            cn.Close()
        Catch myerror As MySql.Data.MySqlClient.MySqlException
        End Try
    End Sub

    ''' <summary>
    ''' Closes without writing anything; edits made on the form are discarded.
    ''' </summary>
    Private Sub btncancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btncancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Also handles Button8.Click, so both buttons queue the same reboot command.
    ''' </summary>
    Private Sub btnrestartappliance_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnrestartappliance.Click, Button8.Click
        RestartAppliance()
    End Sub

    ''' <summary>
    ''' Queues a reboot for the appliance by inserting a command row; nothing is sent to the
    ''' appliance from here.
    ''' </summary>
    Private Sub RestartAppliance()
        'Restart fax appliance
        Dim strsql As String
        ' The queued text ends with CR and LF (Chr(13), Chr(10)), as do all commands this form
        ' queues.
        strsql = "insert into hylafaxcommandqueue(faxcommand) values('shutdown -r now" & Chr(13) & Chr(10) & "')"
        Dim cn As New MySql.Data.MySqlClient.MySqlConnection(MySQLMasterConnectionString)
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(strsql, cn)
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
            cn.Close()
        Catch myerror As MySql.Data.MySqlClient.MySqlException
        End Try
    End Sub

    ''' <summary>
    ''' Queues the appliance's port-count script for the selected layout: plain layouts use one
    ''' script name and USB layouts the USB variant, with the port count as the argument.
    ''' </summary>
    Private Sub SetNumberOfModems()
        'Set appliance port configuration
        Dim strsql As String = ""
        ' Example: "3 Port USB" queues the USB script with argument 3; an unmatched layout leaves
        ' strsql empty before the command runs.
        Select Case cmbfaxapplianceconfiguration.Text
            Case "1 Port"
                strsql = "insert into hylafaxcommandqueue(faxcommand) values('synergyfaxsetports.sh 1" & Chr(13) & Chr(10) & "')"
            Case "2 Port"
                strsql = "insert into hylafaxcommandqueue(faxcommand) values('synergyfaxsetports.sh 2" & Chr(13) & Chr(10) & "')"
            Case "4 Port"
                strsql = "insert into hylafaxcommandqueue(faxcommand) values('synergyfaxsetports.sh 4" & Chr(13) & Chr(10) & "')"
            Case "8 Port"
                strsql = "insert into hylafaxcommandqueue(faxcommand) values('synergyfaxsetports.sh 8" & Chr(13) & Chr(10) & "')"
            Case "1 Port USB"
                strsql = "insert into hylafaxcommandqueue(faxcommand) values('synergyfaxsetportsusb.sh 1" & Chr(13) & Chr(10) & "')"
            Case "2 Port USB"
                strsql = "insert into hylafaxcommandqueue(faxcommand) values('synergyfaxsetportsusb.sh 2" & Chr(13) & Chr(10) & "')"
            Case "3 Port USB"
                strsql = "insert into hylafaxcommandqueue(faxcommand) values('synergyfaxsetportsusb.sh 3" & Chr(13) & Chr(10) & "')"
            Case "4 Port USB"
                strsql = "insert into hylafaxcommandqueue(faxcommand) values('synergyfaxsetportsusb.sh 4" & Chr(13) & Chr(10) & "')"
            Case "5 Port USB"
                strsql = "insert into hylafaxcommandqueue(faxcommand) values('synergyfaxsetportsusb.sh 5" & Chr(13) & Chr(10) & "')"
            Case "6 Port USB"
                strsql = "insert into hylafaxcommandqueue(faxcommand) values('synergyfaxsetportsusb.sh 6" & Chr(13) & Chr(10) & "')"
        End Select
        ' A MySqlException here is caught, and the caller then goes on to queue the reboot.
        Dim cn As New MySql.Data.MySqlClient.MySqlConnection(MySQLMasterConnectionString)
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(strsql, cn)

        Try
            cn.Open()
            cmd.ExecuteNonQuery()
            cn.Close()
        Catch myerror As MySql.Data.MySqlClient.MySqlException
        End Try
    End Sub

    ''' <summary>
    ''' Writes a network interface file named ifcfg-eth0 to the root of the selected drive, using
    ''' DHCP or static settings from the form.
    ''' </summary>
    Private Sub btnsaveconfigtousbkey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnsaveconfigtousbkey.Click
        ' Without a drive the target path would be relative, so the user must pick one first.
        If driveslist.Text = "" Then
            MsgBox("Select Drive to save to first!")
            Exit Sub
        End If

        Dim strstorage As String = ""

        ' RadioButton1 selects DHCP; otherwise the address, mask, gateway and DNS boxes are
        ' written as typed.
        If RadioButton1.Checked = True Then
            'DHCP
            strstorage &= "DEVICE = eth0" & vbCrLf
            strstorage &= "BOOTPROTO = dhcp" & vbCrLf
            strstorage &= "NM_CONTROLLED = yes" & vbCrLf
            strstorage &= "ONBOOT = yes" & vbCrLf
        Else
            'STATIC
            strstorage &= "DEVICE = eth0" & vbCrLf
            strstorage &= "Type = Ethernet" & vbCrLf
            strstorage &= "BOOTPROTO=static" & vbCrLf
            strstorage &= "ONBOOT = yes" & vbCrLf
            strstorage &= "IPADDR=" & txtipaddress.Text & vbCrLf
            strstorage &= "NETMASK=" & txtsubnetmask.Text & vbCrLf
            strstorage &= "GATEWAY=" & txtgateway.Text & vbCrLf
            strstorage &= "IPV6INIT = no" & vbCrLf
            strstorage &= "PEERDNS = yes" & vbCrLf
            strstorage &= "DNS1=" & txtdns1.Text & vbCrLf
            strstorage &= "DNS2=" & txtdns2.Text & vbCrLf
            strstorage &= "USERCTL = yes" & vbCrLf
        End If

        ' The text is first written to a randomly named file in the application folder, so a new
        ' file is created rather than appended to.
        Dim filename As String = Application.StartupPath & "\" & Path.GetRandomFileName & ".cmd"
        File.AppendAllText(filename, strstorage)

        ' File.Move throws if the destination exists, so any old ifcfg-eth0 is removed first; a
        ' failed delete is ignored and then surfaces through the move.
        If System.IO.File.Exists(driveslist.Text & "\ifcfg-eth0") Then
            Try
                System.IO.File.Delete(driveslist.Text & "\ifcfg-eth0")
            Catch ex As Exception
            End Try
        End If


        Try
            ' When the move fails, the temporary file is deleted and the error is shown.
            File.Move(filename, driveslist.Text & "\ifcfg-eth0")
        Catch ex As Exception
            MsgBox(ex.Message)
            Try
                File.Delete(filename)
            Catch ex2 As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Same queuing pattern as RestartAppliance, but with a halt (-h) instead of a reboot (-r).
    ''' </summary>
    Private Sub btnshutdownappliance_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnshutdownappliance.Click
        'Shut down fax appliance
        Dim strsql As String
        strsql = "insert into hylafaxcommandqueue(faxcommand) values('shutdown -h now" & Chr(13) & Chr(10) & "')"
        Dim cn As New MySql.Data.MySqlClient.MySqlConnection(MySQLMasterConnectionString)
        Dim cmd As New MySql.Data.MySqlClient.MySqlCommand(strsql, cn)
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
            cn.Close()
        Catch myerror As MySql.Data.MySqlClient.MySqlException
        End Try
    End Sub

    ''' <summary>
    ''' Re-applies control enabling each time the user picks a different layout.
    ''' </summary>
    Private Sub cmbfaxapplianceconfiguration_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbfaxapplianceconfiguration.SelectedIndexChanged


        Setusablecontrols()

    End Sub

    ''' <summary>
    ''' Enables the CSID box, outgoing tick box and priority control for each port within the
    ''' selected layout and disables the rest; port 1's controls are never changed here, and unknown
    ''' text leaves every control as it was.
    ''' </summary>
    Private Sub Setusablecontrols()
        Select Case cmbfaxapplianceconfiguration.Text
            ' Single-port layouts keep only port 1 editable.
            Case "1 Port"
                txtcsidport2.Enabled = False
                txtcsidport3.Enabled = False
                txtcsidport4.Enabled = False
                txtcsidport5.Enabled = False
                txtcsidport6.Enabled = False
                txtcsidport7.Enabled = False
                txtcsidport8.Enabled = False
                CheckBox2.Enabled = False
                CheckBox3.Enabled = False
                CheckBox4.Enabled = False
                CheckBox5.Enabled = False
                CheckBox6.Enabled = False
                CheckBox7.Enabled = False
                CheckBox8.Enabled = False
                NumericUpDown2.Enabled = False
                NumericUpDown3.Enabled = False
                NumericUpDown4.Enabled = False
                NumericUpDown5.Enabled = False
                NumericUpDown6.Enabled = False
                NumericUpDown7.Enabled = False
                NumericUpDown8.Enabled = False
            Case "2 Port"
                txtcsidport2.Enabled = True
                txtcsidport3.Enabled = False
                txtcsidport4.Enabled = False
                txtcsidport5.Enabled = False
                txtcsidport6.Enabled = False
                txtcsidport7.Enabled = False
                txtcsidport8.Enabled = False
                CheckBox2.Enabled = True
                CheckBox3.Enabled = False
                CheckBox4.Enabled = False
                CheckBox5.Enabled = False
                CheckBox6.Enabled = False
                CheckBox7.Enabled = False
                CheckBox8.Enabled = False
                NumericUpDown2.Enabled = True
                NumericUpDown3.Enabled = False
                NumericUpDown4.Enabled = False
                NumericUpDown5.Enabled = False
                NumericUpDown6.Enabled = False
                NumericUpDown7.Enabled = False
                NumericUpDown8.Enabled = False
            Case "4 Port"
                txtcsidport2.Enabled = True
                txtcsidport3.Enabled = True
                txtcsidport4.Enabled = True
                txtcsidport5.Enabled = False
                txtcsidport6.Enabled = False
                txtcsidport7.Enabled = False
                txtcsidport8.Enabled = False
                CheckBox2.Enabled = True
                CheckBox3.Enabled = True
                CheckBox4.Enabled = True
                CheckBox5.Enabled = False
                CheckBox6.Enabled = False
                CheckBox7.Enabled = False
                CheckBox8.Enabled = False
                NumericUpDown2.Enabled = True
                NumericUpDown3.Enabled = True
                NumericUpDown4.Enabled = True
                NumericUpDown5.Enabled = False
                NumericUpDown6.Enabled = False
                NumericUpDown7.Enabled = False
                NumericUpDown8.Enabled = False
            Case "8 Port"
                txtcsidport2.Enabled = True
                txtcsidport3.Enabled = True
                txtcsidport4.Enabled = True
                txtcsidport5.Enabled = True
                txtcsidport6.Enabled = True
                txtcsidport7.Enabled = True
                txtcsidport8.Enabled = True
                CheckBox2.Enabled = True
                CheckBox3.Enabled = True
                CheckBox4.Enabled = True
                CheckBox5.Enabled = True
                CheckBox6.Enabled = True
                CheckBox7.Enabled = True
                CheckBox8.Enabled = True
                NumericUpDown2.Enabled = True
                NumericUpDown3.Enabled = True
                NumericUpDown4.Enabled = True
                NumericUpDown5.Enabled = True
                NumericUpDown6.Enabled = True
                NumericUpDown7.Enabled = True
                NumericUpDown8.Enabled = True
            ' Same enabling as "1 Port".
            Case "1 Port USB"
                txtcsidport2.Enabled = False
                txtcsidport3.Enabled = False
                txtcsidport4.Enabled = False
                txtcsidport5.Enabled = False
                txtcsidport6.Enabled = False
                txtcsidport7.Enabled = False
                txtcsidport8.Enabled = False
                CheckBox2.Enabled = False
                CheckBox3.Enabled = False
                CheckBox4.Enabled = False
                CheckBox5.Enabled = False
                CheckBox6.Enabled = False
                CheckBox7.Enabled = False
                CheckBox8.Enabled = False
                NumericUpDown2.Enabled = False
                NumericUpDown3.Enabled = False
                NumericUpDown4.Enabled = False
                NumericUpDown5.Enabled = False
                NumericUpDown6.Enabled = False
                NumericUpDown7.Enabled = False
                NumericUpDown8.Enabled = False
            Case "2 Port USB"
                txtcsidport2.Enabled = True
                txtcsidport3.Enabled = False
                txtcsidport4.Enabled = False
                txtcsidport5.Enabled = False
                txtcsidport6.Enabled = False
                txtcsidport7.Enabled = False
                txtcsidport8.Enabled = False
                CheckBox2.Enabled = True
                CheckBox3.Enabled = False
                CheckBox4.Enabled = False
                CheckBox5.Enabled = False
                CheckBox6.Enabled = False
                CheckBox7.Enabled = False
                CheckBox8.Enabled = False
                NumericUpDown2.Enabled = True
                NumericUpDown3.Enabled = False
                NumericUpDown4.Enabled = False
                NumericUpDown5.Enabled = False
                NumericUpDown6.Enabled = False
                NumericUpDown7.Enabled = False
                NumericUpDown8.Enabled = False
            ' Example: "3 Port USB" enables ports 2 and 3 and disables ports 4 to 8.
            Case "3 Port USB"
                txtcsidport2.Enabled = True
                txtcsidport3.Enabled = True
                txtcsidport4.Enabled = False
                txtcsidport5.Enabled = False
                txtcsidport6.Enabled = False
                txtcsidport7.Enabled = False
                txtcsidport8.Enabled = False
                CheckBox2.Enabled = True
                CheckBox3.Enabled = True
                CheckBox4.Enabled = False
                CheckBox5.Enabled = False
                CheckBox6.Enabled = False
                CheckBox7.Enabled = False
                CheckBox8.Enabled = False
                NumericUpDown2.Enabled = True
                NumericUpDown3.Enabled = True
                NumericUpDown4.Enabled = False
                NumericUpDown5.Enabled = False
                NumericUpDown6.Enabled = False
                NumericUpDown7.Enabled = False
                NumericUpDown8.Enabled = False
            Case "4 Port USB"
                txtcsidport2.Enabled = True
                txtcsidport3.Enabled = True
                txtcsidport4.Enabled = True
                txtcsidport5.Enabled = False
                txtcsidport6.Enabled = False
                txtcsidport7.Enabled = False
                txtcsidport8.Enabled = False
                CheckBox2.Enabled = True
                CheckBox3.Enabled = True
                CheckBox4.Enabled = True
                CheckBox5.Enabled = False
                CheckBox6.Enabled = False
                CheckBox7.Enabled = False
                CheckBox8.Enabled = False
                NumericUpDown2.Enabled = True
                NumericUpDown3.Enabled = True
                NumericUpDown4.Enabled = True
                NumericUpDown5.Enabled = False
                NumericUpDown6.Enabled = False
                NumericUpDown7.Enabled = False
                NumericUpDown8.Enabled = False
            Case "5 Port USB"
                txtcsidport2.Enabled = True
                txtcsidport3.Enabled = True
                txtcsidport4.Enabled = True
                txtcsidport5.Enabled = True
                txtcsidport6.Enabled = False
                txtcsidport7.Enabled = False
                txtcsidport8.Enabled = False
                CheckBox2.Enabled = True
                CheckBox3.Enabled = True
                CheckBox4.Enabled = True
                CheckBox5.Enabled = True
                CheckBox6.Enabled = False
                CheckBox7.Enabled = False
                CheckBox8.Enabled = False
                NumericUpDown2.Enabled = True
                NumericUpDown3.Enabled = True
                NumericUpDown4.Enabled = True
                NumericUpDown5.Enabled = True
                NumericUpDown6.Enabled = False
                NumericUpDown7.Enabled = False
                NumericUpDown8.Enabled = False
            Case "6 Port USB"
                txtcsidport2.Enabled = True
                txtcsidport3.Enabled = True
                txtcsidport4.Enabled = True
                txtcsidport5.Enabled = True
                txtcsidport6.Enabled = True
                txtcsidport7.Enabled = False
                txtcsidport8.Enabled = False
                CheckBox2.Enabled = True
                CheckBox3.Enabled = True
                CheckBox4.Enabled = True
                CheckBox5.Enabled = True
                CheckBox6.Enabled = True
                CheckBox7.Enabled = False
                CheckBox8.Enabled = False
                NumericUpDown2.Enabled = True
                NumericUpDown3.Enabled = True
                NumericUpDown4.Enabled = True
                NumericUpDown5.Enabled = True
                NumericUpDown6.Enabled = True
                NumericUpDown7.Enabled = False
                NumericUpDown8.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' Runs the Windows net command through Shell, which returns without waiting; the service name
    ''' is quoted because it contains spaces.
    ''' </summary>
    Private Sub btnservicestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnservicestart.Click
        Shell("net start " & Chr(34) & "ZalnoDor Fax Service" & Chr(34), AppWinStyle.NormalFocus)
    End Sub

    ''' <summary>
    ''' Same as the start button but with net stop; the command's result is not checked.
    ''' </summary>
    Private Sub btnservicestop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnservicestop.Click
        Shell("net stop " & Chr(34) & "ZalnoDor Fax Service" & Chr(34), AppWinStyle.NormalFocus)
    End Sub

End Class
End Namespace
