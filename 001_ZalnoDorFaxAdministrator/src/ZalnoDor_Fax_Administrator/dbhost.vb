Namespace ZalnoDor_Fax_Administrator
''' <summary>
''' Dialog for editing the MySQL connection settings. On load it fills its text boxes from the
''' shared settings fields, and OK writes the edited values back to those fields and to the
''' registry.
''' </summary>
Public Class dbhost
    Private Sub btncancel_Click(sender As Object, e As EventArgs) Handles btncancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Drops the shared fdbhost reference when this form closes, so that reference does not keep
    ''' pointing at the closed form.
    ''' </summary>
    Private Sub dbhost_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        If Not IsNothing(fdbhost) Then
            fdbhost = Nothing
        End If
    End Sub

    Private Sub dbhost_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The host is read through GetDBHost(), while port, username and password are taken
        ' straight from the shared fields.
        txtdbhost.Text = GetDBHost()
        txtMySQLPort.Text = MySQLPort
        txtusername.Text = MySQLUsername
        txtpassword.Text = MySQLPassword
    End Sub

    Private Sub btnok_Click(sender As Object, e As EventArgs) Handles btnok.Click
        MySQLHostname = txtdbhost.Text
        MySQLPort = txtMySQLPort.Text
        MySQLUsername = txtusername.Text
        MySQLPassword = txtpassword.Text

        ' All four values go under the same LocalMachine key; the username and password are stored
        ' base64-encoded, while the hostname and port are stored as typed.
        WriteToRegistry(Microsoft.Win32.RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Hostname", MySQLHostname)
        WriteToRegistry(Microsoft.Win32.RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Port", MySQLPort)
        WriteToRegistry(Microsoft.Win32.RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Username", base64Encode(MySQLUsername))
        WriteToRegistry(Microsoft.Win32.RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Password", base64Encode(MySQLPassword))

        ' The connection string uses the plain (unencoded) values, with pooling disabled and the
        ' database name fixed.
        MySQLMasterConnectionString = "pooling=false; User=" & MySQLUsername & "; Host=" & MySQLHostname & "; Port=" & MySQLPort & "; Database=zalnodor; Password=" & MySQLPassword & ""
        MsgBox("If you made changes to the database MySql Hostname or MySql Port" & vbCrLf & "you will have to restart the 'ZalnoDor Fax Service'" & vbCrLf & "to finalize changes!")
        ' Called only after the shared fields and connection string are updated, so AfterStarted
        ' sees the new settings.
        fmain.AfterStarted()

        Me.Close()
    End Sub
End Class
End Namespace
