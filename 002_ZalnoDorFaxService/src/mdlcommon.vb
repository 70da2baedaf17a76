' Shared settings and helpers for a fax service that uses MySQL, the Windows registry, the event
' log and FTP. Connection, FTP and path values start as module-level defaults, and GetDBSettings
' and GetSynergyDataDirectorySettings overwrite some of them from the database, so those should
' run before FTPFile or anything that reads StrFtpHost or StrSynergyDataDirectory. A separate set
' of routines renames files so each name starts with a yyyy-MM-dd date: ArgRename walks a folder
' through loopdirectories, and DocDateFile renames each file. The matter lookups,
' FaxTransactionTypeExists and PostNewTransaction each open their own connection from
' MySQLMasterConnectionString and close it before returning.
Imports MySql.Data.MySqlClient

Module mdlcommon
    Public BolStarted As Boolean = False

    Public IsTest As Boolean = False

    ''' <summary>
    ''' Every database helper in this module opens its connection with this string, so changing the
    ''' target database means changing it here.
    ''' </summary>
    Public MySQLMasterConnectionString As String = "User=root; Host=localhost; Port=3306; Database=zalnodor; Password=DB_PASSWORD_PLACEHOLDER"
    ''' <summary>
    ''' Subkey under HKEY_LOCAL_MACHINE that GetDBHost reads. It names the 32-bit registry node
    ''' explicitly and ends in a backslash.
    ''' </summary>
    Public RegistryLocalMachineSoftwarePath As String = "SOFTWARE\Wow6432Node\SYNERGY\MATTERS\"

    ''' <summary>
    ''' Prefix for the local log file and for the flag files that FTPFile and PostNewTransaction
    ''' test for. Names are appended to it directly, so it must end with a path separator.
    ''' </summary>
    Public AppPath As String

    Public MySQLHostname As String = "localhost"
    Public MySQLPort As String = "3306"

    Public MySQLUsername As String = "sm"
    Public MySQLPassword As String = "DB_PASSWORD_PLACEHOLDER"

    ''' <summary>
    ''' Default FTP host. GetDBSettings replaces it with the faxappliancehost column when it finds a
    ''' firmdetails row.
    ''' </summary>
    Public StrFtpHost As String = "192.168.1.172"
    Public StrFtpUsername As String = "sf"
    Public StrFtpPassword As String = "FTP_PASSWORD_PLACEHOLDER"
    Public StrFtpPort As String = "21"

    Public StrOSVersion As String

    ''' <summary>
    ''' These two flags and IntDocDateFormat keep these defaults until GetDBSettings reads a
    ''' firmdetails row.
    ''' </summary>
    Public serverbasedemailnotifications As Integer = 1
    Public sendattachmentwithnotifications As Integer = 1

    ''' <summary>
    ''' A single EventLog instance that every LogMessage call shares. LogMessage sets its Source
    ''' each time before writing.
    ''' </summary>
    Private MyLog As EventLog = New EventLog

    Public BolTest As Boolean

    Public StrEncryptedUsername As String
    Public StrEncryptedPassword As String
    Public IntRingCentralEnabled As Integer

    Public StrClientID As String
    Public StrMatterID As String
    Public StrArg As String

    Private BolSubDirectories As Boolean

    Public IntDocDateFormat As Integer

    ''' <summary>
    ''' Default document root. GetSynergyDataDirectorySettings replaces it from the settings table
    ''' and makes sure it ends in a backslash.
    ''' </summary>
    Public StrSynergyDataDirectory As String = "\\dev-pc\Main\Synergy\"

    ''' <summary>
    ''' True when the name is longer than 8 characters and its first 8 characters are all digits.
    ''' For example, "20190315 memo.pdf" gives True, while an 8-character name such as "20190315"
    ''' gives False because of the length test.
    ''' </summary>
    Public Function FilenameIsDated(ByVal StrFilename As String) As Boolean
        If StrFilename.Length > 8 Then
            FilenameIsDated = True
            For i = 0 To 7
                ' The loop does not stop at the first non-digit. It only clears the result, so any
                ' one non-digit among the 8 characters gives False.
                If Not IsNumeric(CChar(StrFilename.Substring(i, 1))) Then FilenameIsDated = False
            Next i
        Else
            FilenameIsDated = False
        End If
    End Function

    ''' <summary>
    ''' Case-insensitive "tab" prefix test. The name must be longer than 3 characters, so "tab"
    ''' alone gives False and "Tab1.pdf" gives True.
    ''' </summary>
    Public Function FilenameIsTAB(ByVal StrFilename As String) As Boolean
        If StrFilename.Length > 3 Then
            If StrFilename.Substring(0, 3).ToLower = "tab" Then
                FilenameIsTAB = True
            Else
                FilenameIsTAB = False
            End If
        Else
            FilenameIsTAB = False
        End If
    End Function

    ''' <summary>
    ''' Gives False only when the lower-cased path contains "\windows\" with backslashes on both
    ''' sides. For example, "C:\Windows\Temp\a.txt" gives False and "C:\mywindowsdocs\a.txt" gives
    ''' True.
    ''' </summary>
    Public Function DirOKtoRenameFiles(ByVal strfilepathname As String) As Boolean
        Dim boltemp As Boolean = True
        If InStr(strfilepathname.ToLower, "\windows\") > 0 Then
            boltemp = False
        End If
        Return boltemp
    End Function

    ''' <summary>
    ''' Matches the yyyy-MM-dd prefix that DocDateFile writes. The name must be longer than 10
    ''' characters, digits must be at positions 0-3, 5-6 and 8-9, and dashes at 4 and 7. Digit
    ''' values are not range-checked, so "2019-13-45 x" still passes.
    ''' </summary>
    Public Function FilenameIsNewDated(ByVal StrFilename As String) As Boolean
        If StrFilename.Length > 10 Then
            FilenameIsNewDated = True
            For i = 0 To 3
                If Not IsNumeric(CChar(StrFilename.Substring(i, 1))) Then FilenameIsNewDated = False
            Next i
            If StrFilename.Substring(4, 1) <> "-" Then FilenameIsNewDated = False
            For i = 5 To 6
                If Not IsNumeric(CChar(StrFilename.Substring(i, 1))) Then FilenameIsNewDated = False
            Next i
            If StrFilename.Substring(7, 1) <> "-" Then FilenameIsNewDated = False
            For i = 8 To 9
                If Not IsNumeric(CChar(StrFilename.Substring(i, 1))) Then FilenameIsNewDated = False
            Next i
        Else
            FilenameIsNewDated = False
        End If
    End Function

    ''' <summary>
    ''' Depth-first walk: when subdirectories are enabled it descends into every child before
    ''' renaming the files of the current folder.
    ''' </summary>
    Private Sub loopdirectories(ByVal strPath As String)
        Dim MyDirInfo As IO.DirectoryInfo = New IO.DirectoryInfo(strPath & "\")
        ' BolSubDirectories is module-level. ArgRename sets it from the user's answer before each
        ' run.
        If BolSubDirectories Then
            For Each dirInfo In MyDirInfo.GetDirectories
                loopdirectories(strPath & "\" & dirInfo.Name)
            Next dirInfo
        End If
        ' GetFiles returns an array taken before the loop starts, so files renamed during the loop
        ' are not picked up again under their new names.
        For Each FileInfo In MyDirInfo.GetFiles
            DocDateFile(FileInfo.FullName)
        Next FileInfo
    End Sub

    ''' <summary>
    ''' An empty argument does nothing. An existing directory triggers a Yes/No prompt and then a
    ''' walk, and anything else is passed to DocDateFile as a single file path.
    ''' </summary>
    Private Sub ArgRename(ByVal StrTheArgumentName As String)
        If StrTheArgumentName <> "" Then
            If IO.Directory.Exists(StrTheArgumentName) Then
                ' Reset before asking, so a Yes from an earlier run does not carry over into this
                ' one.
                BolSubDirectories = False
                If MsgBox("Would you like to RENAME all files in" & vbCrLf & "ALL SUB directories of this folder too?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                    BolSubDirectories = True
                End If
                loopdirectories(StrTheArgumentName)
            Else
                DocDateFile(StrTheArgumentName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Skips names that already start with yyyy-MM-dd. A name that starts with 8 digits has those
    ''' digits rewritten as a dashed date; any other name is prefixed with its last-modified date.
    ''' For example, "memo.pdf" modified on 15 March 2019 becomes "2019-03-15 memo.pdf".
    ''' </summary>
    Private Sub DocDateFile(ByVal StrFullFilePathName As String)
        Dim FInfo As New System.IO.FileInfo(StrFullFilePathName)
        ' Uses FullName so the name is taken after the path has been normalised into an absolute
        ' form.
        Dim StrTheFilename As String = GetTrueFilenameFromPath(FInfo.FullName)
        If Not FilenameIsNewDated(StrTheFilename) Then
            Dim BolStartsWithOldFormatDate As Boolean = FilenameIsDated(StrTheFilename)
            Dim DateCreated As DateTime = FInfo.CreationTime
            Dim DateModified As DateTime = FInfo.LastWriteTime
            ' The extension includes its dot. For "memo.pdf" the root is "memo", and a name with
            ' no extension keeps its whole name as the root.
            Dim StrRootname As String = StrTheFilename.Substring(0, StrTheFilename.Length - FInfo.Extension.Length)
            Dim StrNewDate As String = Format(DateModified, "yyyy-MM-dd")
            Dim StrExtension As String = FInfo.Extension
            If BolStartsWithOldFormatDate Then
                ' Reformats the leading digits. "20190315 memo.pdf" gives "2019-03-15"; the
                ' modified date computed above is then ignored.
                StrNewDate = StrTheFilename.Substring(0, 4) & "-" & StrTheFilename.Substring(4, 2) & "-" & StrTheFilename.Substring(6, 2)
            End If
            Dim StrTargetFullFilePathName As String
            If BolStartsWithOldFormatDate Then
                ' Drops the 8 digits and the one character after them, so "20190315 memo" and
                ' "20190315_memo" both become "memo". A root of 9 characters or fewer is kept
                ' whole, so "20190315x.pdf" becomes "2019-03-15 20190315x.pdf".
                If StrRootname.Length > 9 Then
                    StrRootname = StrRootname.Substring(9)
                    StrTargetFullFilePathName = FInfo.DirectoryName & "\" & StrNewDate & " " & StrRootname & StrExtension
                Else
                    StrTargetFullFilePathName = FInfo.DirectoryName & "\" & StrNewDate & " " & StrRootname & StrExtension
                End If
            Else
                StrTargetFullFilePathName = FInfo.DirectoryName & "\" & StrNewDate & " " & StrRootname & StrExtension
            End If
            ' Name collisions are resolved by numbering. The counter is bumped before use, so the
            ' first alternative is "2019-03-15 memo (2).pdf", then "(3)", and so on until a free
            ' name is found.
            Dim IntFilenameCopyCounter As Integer = 1
            Do While IO.File.Exists(StrTargetFullFilePathName)
                IntFilenameCopyCounter += 1
                StrTargetFullFilePathName = FInfo.DirectoryName & "\" & StrNewDate & " " & StrRootname & " (" & IntFilenameCopyCounter.ToString & ")" & StrExtension
            Loop
            Try
                ' Any failure in the move or in the timestamp updates is swallowed, and the file
                ' keeps its old name.
                IO.File.Move(FInfo.FullName, StrTargetFullFilePathName)
                ' For files named from their modified date, the creation and write times captured
                ' before the move are written back, so the date in the name still matches the
                ' file's modified time.
                If Not BolStartsWithOldFormatDate Then
                    Dim FInfoNew As New System.IO.FileInfo(StrTargetFullFilePathName)
                    FInfoNew.CreationTime = DateCreated
                    FInfoNew.LastWriteTime = DateModified
                    FInfoNew.Refresh()
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the text after the last backslash. A string with no backslash is returned unchanged,
    ''' and a string ending in a backslash gives "".
    ''' </summary>
    Private Function GetTrueFilenameFromPath(ByVal StrFullFilenamePath As String) As String
        Dim StrArray() As String = Split(StrFullFilenamePath, "\")
        Dim IntArraySize As Integer
        Dim StrFilename As String
        IntArraySize = UBound(StrArray)
        StrFilename = StrArray(IntArraySize)
        Return StrFilename
    End Function

    ''' <summary>
    ''' Maps the hive enum to its base key, opens the subkey writable or creates it if it is
    ''' missing, then sets the value. Any exception is swallowed.
    ''' </summary>
    Public Function WriteToRegistry(ByVal ParentKeyHive As Microsoft.Win32.RegistryHive, ByVal SubKeyName As String, ByVal ValueName As String, ByVal Value As Object) As Boolean
        Dim RegKey As Microsoft.Win32.RegistryKey = Nothing
        Dim SubKey As Microsoft.Win32.RegistryKey
        Try
            Select Case ParentKeyHive
                Case Microsoft.Win32.RegistryHive.ClassesRoot
                    RegKey = Microsoft.Win32.Registry.ClassesRoot
                Case Microsoft.Win32.RegistryHive.CurrentConfig
                    RegKey = Microsoft.Win32.Registry.CurrentConfig
                Case Microsoft.Win32.RegistryHive.CurrentUser
                    RegKey = Microsoft.Win32.Registry.CurrentUser
                Case Microsoft.Win32.RegistryHive.DynData
                    RegKey = Microsoft.Win32.Registry.DynData
                Case Microsoft.Win32.RegistryHive.LocalMachine
                    RegKey = Microsoft.Win32.Registry.LocalMachine
                Case Microsoft.Win32.RegistryHive.PerformanceData
                    RegKey = Microsoft.Win32.Registry.PerformanceData
                Case Microsoft.Win32.RegistryHive.Users
                    RegKey = Microsoft.Win32.Registry.Users
            End Select
            If RegKey Is Nothing Then
                SubKey = Nothing
            Else
                ' The True argument asks for write access, which SetValue needs.
                SubKey = RegKey.OpenSubKey(SubKeyName, True)
            End If
            If SubKey Is Nothing Then
                SubKey = RegKey.CreateSubKey(SubKeyName)
            End If
            SubKey.SetValue(ValueName, Value)
        Catch ex As Exception
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Reads a value as a string. ErrInfo is ByRef: on an exception it receives the message, and
    ''' when nothing was read and no error occurred it receives a fixed "not found" text.
    ''' </summary>
    Public Function RegValue(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Key As String, ByVal ValueName As String, Optional ByRef ErrInfo As String = "") As String
        Dim RegKey As Microsoft.Win32.RegistryKey
        Select Case Hive
            Case Microsoft.Win32.RegistryHive.ClassesRoot
                RegKey = Microsoft.Win32.Registry.ClassesRoot
            Case Microsoft.Win32.RegistryHive.CurrentConfig
                RegKey = Microsoft.Win32.Registry.CurrentConfig
            Case Microsoft.Win32.RegistryHive.CurrentUser
                RegKey = Microsoft.Win32.Registry.CurrentUser
            Case Microsoft.Win32.RegistryHive.DynData
                RegKey = Microsoft.Win32.Registry.DynData
            Case Microsoft.Win32.RegistryHive.LocalMachine
                RegKey = Microsoft.Win32.Registry.LocalMachine
            Case Microsoft.Win32.RegistryHive.PerformanceData
                RegKey = Microsoft.Win32.Registry.PerformanceData
            Case Microsoft.Win32.RegistryHive.Users
                RegKey = Microsoft.Win32.Registry.Users
        End Select
        Dim myret As String
        Try
            Dim mySubKey As Microsoft.Win32.RegistryKey = RegKey.OpenSubKey(Key)
            If mySubKey IsNot Nothing Then
                ' GetValue returns an Object, which is converted implicitly to String on
                ' assignment.
                myret = mySubKey.GetValue(ValueName)
            End If
        Catch ex As Exception
            ErrInfo = ex.Message
        Finally
            ' Finally runs on both paths, so a missing key or a missing value is reported the same
            ' way. If the caller passes a non-empty ErrInfo, that text is kept and the not-found
            ' text is not set.
            If ErrInfo = "" And myret = "" Then
                ErrInfo = "No value found for requested registry key"
            End If
        End Try
        Return myret
    End Function

    ''' <summary>
    ''' Opens the hive in the default registry view. DeleteSubKey fails on a key that still has
    ''' subkeys, and the error is shown only in test mode before False is returned.
    ''' </summary>
    Public Function DeleteRegistryKey(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Key As String) As Boolean
        Try
            Microsoft.Win32.RegistryKey.OpenBaseKey(Hive, Microsoft.Win32.RegistryView.Default).DeleteSubKey(Key)
            Return True
        Catch ex As Exception
            ShowMsg(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the key together with all of its subkeys. Errors follow the same ShowMsg-then-False
    ''' path as DeleteRegistryKey.
    ''' </summary>
    Public Function DeleteRegistryTree(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Key As String) As Boolean
        Try
            Microsoft.Win32.RegistryKey.OpenBaseKey(Hive, Microsoft.Win32.RegistryView.Default).DeleteSubKeyTree(Key)
            Return True
        Catch ex As Exception
            ShowMsg(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Key is used as a value name directly under the hive root, not as a subkey path.
    ''' </summary>
    Public Function DeleteRegistryValue(ByVal Hive As Microsoft.Win32.RegistryHive, ByVal Key As String) As Boolean
        Try
            Microsoft.Win32.RegistryKey.OpenBaseKey(Hive, Microsoft.Win32.RegistryView.Default).DeleteValue(Key)
            Return True
        Catch ex As Exception
            ShowMsg(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Silent unless IsTest is set, so in normal runs the registry delete helpers report errors
    ''' only through their return value.
    ''' </summary>
    Public Sub ShowMsg(ByVal StrTheMessage As String)
        If IsTest Then
            MsgBox(StrTheMessage)
        End If
    End Sub

    ''' <summary>
    ''' Returns "" when the value cannot be read, because RegValue returns its empty result and any
    ''' exception is caught here.
    ''' </summary>
    Public Function GetDBHost() As String
        Dim StrHost As String = ""
        Try
            StrHost = RegValue(Microsoft.Win32.RegistryHive.LocalMachine, RegistryLocalMachineSoftwarePath, "MySQL Hostname")
        Catch ex As Exception
        End Try
        Return StrHost
    End Function

    ''' <summary>
    ''' Reads only the firmdetails row with id 1. If that row is missing, every field keeps its
    ''' earlier value.
    ''' </summary>
    Public Sub GetDBSettings()
        LogMessage("Getting DBSettings")
        Dim MyQuery As String = "Select documentdatingformat,serverbasedemailnotifications,sendattachmentwithnotifications,faxappliancehost from firmdetails where id=1"
        Dim MyConnection As New MySqlConnection(MySQLMasterConnectionString)
        Dim MyCommand As New MySqlCommand(MyQuery, MyConnection)
        Try
            MyConnection.Open()
            Dim DR As MySqlDataReader = MyCommand.ExecuteReader()
            While DR.Read
                IntDocDateFormat = DR.GetInt32(0)
                serverbasedemailnotifications = DR.GetInt32(1)
                sendattachmentwithnotifications = DR.GetInt32(2)
                ' Concatenating with "" turns a NULL host into an empty string instead of an
                ' error.
                StrFtpHost = DR.Item(3) & ""
            End While
            DR.Close()
            MyConnection.Close()
        Catch ex As MySqlException
            LogMessage(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads rootdocspath from the settings row with id 1. With no row, the default path stays in
    ''' place.
    ''' </summary>
    Public Sub GetSynergyDataDirectorySettings()
        LogMessage("Getting SynergyDataDirectory from Settings")
        Dim MyQuery As String = "Select rootdocspath from settings where id=1"
        Dim MyConnection As New MySqlConnection(MySQLMasterConnectionString)
        Dim MyCommand As New MySqlCommand(MyQuery, MyConnection)
        Try
            MyConnection.Open()
            Dim DR As MySqlDataReader = MyCommand.ExecuteReader()
            While DR.Read
                StrSynergyDataDirectory = DR.GetString(0) & ""
                ' The trailing backslash lets callers append a file name directly.
                If Not StrSynergyDataDirectory.EndsWith("\") Then StrSynergyDataDirectory = StrSynergyDataDirectory & "\"
            End While
            DR.Close()
            MyConnection.Close()
        Catch ex As MySqlException
            LogMessage(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when no matter row matches. There is no Try here, so a connection or query
    ''' failure reaches the caller.
    ''' </summary>
    Public Function MatterFilenumber(ByVal Int64MatterID As Int64) As String
        MatterFilenumber = ""
        Dim MyQuery As String = "select filenumber from matters where matter_id=" & Int64MatterID & ""
        Dim MyConnection As New MySqlConnection(MySQLMasterConnectionString)
        Dim MyCommand As New MySqlCommand(MyQuery, MyConnection)
        MyConnection.Open()
        Dim DR As MySqlDataReader = MyCommand.ExecuteReader
        If DR.Read Then
            ' Concatenating with "" turns a NULL filenumber into "".
            MatterFilenumber = DR.Item(0) & ""
        End If
        If Not DR Is Nothing Then
            DR.Close()
            DR = Nothing
        End If
        If Not MyConnection Is Nothing Then
            MyConnection.Close()
            MyConnection = Nothing
        End If
    End Function

    ''' <summary>
    ''' Backslash-escapes characters that MySQL treats specially inside quoted string literals. For
    ''' example, O'Brien becomes O\'Brien and a tab becomes \t.
    ''' </summary>
    Public Function Master_FilterSpecialDBchars(ByVal StrIn As String) As String
        Dim StrOut As String = StrIn
        StrOut = Replace(StrOut, vbNullChar, "\0")
        StrOut = Replace(StrOut, "\", "\\")
        StrOut = Replace(StrOut, "'", "\'")
        StrOut = Replace(StrOut, Chr(34), "\" & Chr(34))
        StrOut = Replace(StrOut, Chr(10), "\n")
        StrOut = Replace(StrOut, Chr(13), "\r")
        StrOut = Replace(StrOut, Chr(9), "\t")
        StrOut = Replace(StrOut, Chr(26), "\z")
        Return StrOut
    End Function

    ''' <summary>
    ''' Applies the same replacements, in the same order, as Master_FilterSpecialDBchars.
    ''' </summary>
    Public Function FilterSQL(ByVal StrIn As String) As String
        Dim StrOut As String = StrIn
        StrOut = Replace(StrOut, vbNullChar, "\0")
        StrOut = Replace(StrOut, "\", "\\")
        StrOut = Replace(StrOut, "'", "\'")
        StrOut = Replace(StrOut, Chr(34), "\" & Chr(34))
        StrOut = Replace(StrOut, Chr(10), "\n")
        StrOut = Replace(StrOut, Chr(13), "\r")
        StrOut = Replace(StrOut, Chr(9), "\t")
        StrOut = Replace(StrOut, Chr(26), "\z")
        Return StrOut
    End Function

    ''' <summary>
    ''' Appends a line with a timestamp to smf.log under AppPath. Every error is ignored, so logging
    ''' never interrupts the caller.
    ''' </summary>
    Public Sub LogMessageLocalFile(ByVal StrMessage As String)
        Dim MyFilenumber As Integer = FreeFile()

        ' get file information
        Dim myFileInfo As New System.IO.FileInfo(AppPath & "smf.log")

        ' check whether the file exists
        If myFileInfo.Exists = True Then

            ' check whether the file is larger than 10MB
            If myFileInfo.Length > 10000000 Then

                ' delete the file
                Try
                    myFileInfo.Delete()
                Catch ex As Exception

                End Try

            End If

        End If

        ' log the processing information to the file
        Try
            FileOpen(MyFilenumber, AppPath & "smf.log", OpenMode.Append)
            PrintLine(MyFilenumber, Now & " " & StrMessage)
            FileClose(MyFilenumber)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as MatterFilenumber: "" when no row matches, and connection errors reach the
    ''' caller.
    ''' </summary>
    Public Function MatterResponsibleLawyer(ByVal Int64MatterID As Int64) As String
        MatterResponsibleLawyer = ""
        Dim MyQuery As String = "select responsiblelawyer from matters where matter_id=" & Int64MatterID & ""
        Dim MyConnection As New MySqlConnection(MySQLMasterConnectionString)
        Dim MyCommand As New MySqlCommand(MyQuery, MyConnection)
        MyConnection.Open()
        Dim DR As MySqlDataReader = MyCommand.ExecuteReader
        If DR.Read Then
            MatterResponsibleLawyer = DR.Item(0) & ""
        End If
        If Not DR Is Nothing Then
            DR.Close()
            DR = Nothing
        End If
        If Not MyConnection Is Nothing Then
            MyConnection.Close()
            MyConnection = Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns "" both when no row matches and when subbillingcode is NULL.
    ''' </summary>
    Public Function MatterSubBillingCode(ByVal Int64MatterID As Int64) As String
        MatterSubBillingCode = ""
        Dim MyQuery As String = "select subbillingcode from matters where matter_id=" & Int64MatterID & ""
        Dim MyConnection As New MySqlConnection(MySQLMasterConnectionString)
        Dim MyCommand As New MySqlCommand(MyQuery, MyConnection)
        MyConnection.Open()
        Dim DR As MySqlDataReader = MyCommand.ExecuteReader
        If DR.Read Then
            If DR.IsDBNull(0) Then
                MatterSubBillingCode = ""
            Else
                MatterSubBillingCode = DR.GetString(0) & ""
            End If
        End If
        If Not DR Is Nothing Then
            DR.Close()
            DR = Nothing
        End If
        If Not MyConnection Is Nothing Then
            MyConnection.Close()
            MyConnection = Nothing
        End If
    End Function

    ''' <summary>
    ''' Counts transaction types with autoposttype 9 for the given sub-billing code and returns
    ''' False on any error. An empty code matches rows where the column is empty or NULL.
    ''' </summary>
    Public Function FaxTransactionTypeExists(ByVal StrTheSubBillingCode As String) As Boolean
        Dim mydr As MySqlDataReader
        Dim myconnection As MySqlConnection
        Dim myret As Boolean = False
        Try
            Dim StrQuery As String
            If StrTheSubBillingCode = "" Then
                StrQuery = "select count(*) from transactiontypes where autoposttype=9 and (subbillingcode='' or subbillingcode is null)"
            Else
                ' The parameter is added in both branches; only this query refers to it.
                StrQuery = "select count(*) from transactiontypes where autoposttype=9 and subbillingcode=@subbillingcode"
            End If
            ' Every call writes the query text to the event log.
            LogMessage(StrQuery)
            myconnection = New MySqlConnection(MySQLMasterConnectionString)
            Dim MyCommand As New MySqlCommand(StrQuery, myconnection)
            MyCommand.Parameters.AddWithValue("@subbillingcode", StrTheSubBillingCode)
            myconnection.Open()
            mydr = MyCommand.ExecuteReader
            If mydr.Read Then
                If mydr.GetInt32(0) > 0 Then
                    myret = True
                End If
            End If
        Catch ex As Exception
            LogMessage(ex.Message)
        Finally
            ' Finally closes the reader and the connection whether or not the query succeeded.
            If Not mydr Is Nothing Then
                mydr.Close()
                mydr = Nothing
            End If
            If Not myconnection Is Nothing Then
                myconnection.Close()
                myconnection = Nothing
            End If
        End Try
        Return myret
    End Function

    ''' <summary>
    ''' Inserts one transactions row with posted=1 and exported=0. The billing user is the source
    ''' lawyer when IntRateSource is 2 and the logged-on user otherwise, and that user's billing id
    ''' is looked up first.
    ''' </summary>
    Public Sub PostNewTransaction(ByVal StrTheFilenumber As String, ByVal StrPostedDateTime As String, ByVal StrApplicableDateTime As String, ByVal StrResponsibleLawyer As String, ByVal Int64ClientID As Int64, ByVal Int64MatterID As Int64, ByVal StrTransactionDescription As String, ByVal StrSelectedTransactionType As String, ByVal StrSelectedBillingCode As String, ByVal StrSelectedsubbillingcode As String, ByVal StrRate As String, ByVal DecQuantity As Decimal, ByVal StrCharge As String, ByVal IntRateSource As Integer, ByVal StrSourceLawyer As String, ByVal StrLoggedOnUsername As String, Optional ByVal StrExplanation As String = "")
        Dim StrUsernameToUse As String
        If IntRateSource = 2 Then
            StrUsernameToUse = StrSourceLawyer
        Else
            StrUsernameToUse = StrLoggedOnUsername
        End If

        Dim StrQuery As String
        ' When the flag file labourrights.dat exists in AppPath, billingcode is a fixed literal in
        ' the SQL and the @billingcode parameter is not referenced.
        If IO.File.Exists(AppPath & "labourrights.dat") Then
            StrQuery = "Insert into transactions(eventtype,posted,filenumber,billinguserid,postedusername,responsiblelawyer,client_id,matter_id,username,description,type,billingcode,subbillingcode,rate,qty,charge,exported,applicabledatetime,posteddatetime,ratesource,ratesourcelawyer,explanation) values(9,1,@filenumber,@billinguserid,@postedusername,@responsiblelawyer,@client_id,@matter_id,@username,@description,@type,'5511',@subbillingcode,@rate,@qty,@charge,0,@applicabledatetime,@posteddatetime,@ratesource,@ratesourcelawyer,@explanation)"
        Else
            StrQuery = "Insert into transactions(eventtype,posted,filenumber,billinguserid,postedusername,responsiblelawyer,client_id,matter_id,username,description,type,billingcode,subbillingcode,rate,qty,charge,exported,applicabledatetime,posteddatetime,ratesource,ratesourcelawyer,explanation) values(9,1,@filenumber,@billinguserid,@postedusername,@responsiblelawyer,@client_id,@matter_id,@username,@description,@type,@billingcode,@subbillingcode,@rate,@qty,@charge,0,@applicabledatetime,@posteddatetime,@ratesource,@ratesourcelawyer,@explanation)"
        End If
        Dim MyConnection As New MySqlConnection(MySQLMasterConnectionString)
        Dim MyCommand As New MySqlCommand(StrQuery, MyConnection)
        MyCommand.Parameters.AddWithValue("@filenumber", StrTheFilenumber)
        ' This lookup runs before the insert connection opens and gives "" for an unknown user.
        MyCommand.Parameters.AddWithValue("@billinguserid", GetUserBillingID(StrUsernameToUse))
        MyCommand.Parameters.AddWithValue("@postedusername", StrLoggedOnUsername)
        MyCommand.Parameters.AddWithValue("@responsiblelawyer", StrResponsibleLawyer)
        MyCommand.Parameters.AddWithValue("@client_id", Int64ClientID)
        MyCommand.Parameters.AddWithValue("@matter_id", Int64MatterID)
        MyCommand.Parameters.AddWithValue("@username", StrUsernameToUse)
        MyCommand.Parameters.AddWithValue("@description", StrTransactionDescription)
        MyCommand.Parameters.AddWithValue("@type", StrSelectedTransactionType)
        MyCommand.Parameters.AddWithValue("@billingcode", StrSelectedBillingCode)
        MyCommand.Parameters.AddWithValue("@subbillingcode", StrSelectedsubbillingcode)
        ' A leading dollar sign is stripped before conversion, so "$125.50" becomes 125.5. CDec
        ' runs outside the Try, so non-numeric text throws to the caller.
        MyCommand.Parameters.AddWithValue("@rate", CDec(Replace(StrRate, "$", "")))
        MyCommand.Parameters.AddWithValue("@qty", DecQuantity)
        MyCommand.Parameters.AddWithValue("@charge", CDec(Replace(StrCharge, "$", "")))
        MyCommand.Parameters.AddWithValue("@applicabledatetime", StrApplicableDateTime)
        MyCommand.Parameters.AddWithValue("@posteddatetime", StrPostedDateTime)
        MyCommand.Parameters.AddWithValue("@ratesource", IntRateSource)
        MyCommand.Parameters.AddWithValue("@ratesourcelawyer", StrSourceLawyer)
        MyCommand.Parameters.AddWithValue("@explanation", StrExplanation)
        If BolTest Then LogMessage(StrQuery)
        ' Open and insert failures are logged only, and the caller receives no signal that the
        ' insert failed.
        Try
            MyConnection.Open()
            MyCommand.ExecuteNonQuery()
        Catch ex As Exception
            LogMessage(ex.Message)
        End Try
        If Not MyCommand Is Nothing Then
            MyCommand = Nothing
        End If
        If Not MyConnection Is Nothing Then
            MyConnection.Close()
            MyConnection = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns "" when the user is not found or when any error occurs, since the Catch is empty.
    ''' </summary>
    Public Function GetUserBillingID(ByVal StrUsername As String) As String
        GetUserBillingID = ""
        Dim MyQuery As String
        MyQuery = "select billinguserid from users where username=@username"
        Dim MyConnection As New MySqlConnection(MySQLMasterConnectionString)
        Dim MyCommand As New MySqlCommand(MyQuery, MyConnection)
        MyCommand.Parameters.AddWithValue("@username", StrUsername)
        Dim DR As MySqlDataReader
        Try
            MyConnection.Open()
            DR = MyCommand.ExecuteReader
            If DR.Read Then
                GetUserBillingID = DR.GetString(0)
            End If
        Catch ex As Exception
        Finally
            If Not DR Is Nothing Then
                DR.Close()
            End If
            If Not MyConnection Is Nothing Then
                MyConnection.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Creates the event source the first time it is missing; if creation fails, that error is
    ''' ignored and WriteEntry may still fail. Each message is written as an Information entry.
    ''' </summary>
    Public Sub LogMessage(ByVal StrTheMessage As String, Optional ByVal istest As Boolean = False)
        If EventLog.SourceExists("ZalnoDorFaxService") = False Then
            Try
                EventLog.CreateEventSource("ZalnoDorFaxService", "ZalnoDorFaxService Log")
            Catch ex As Exception
            End Try
        End If
        MyLog.Source = "ZalnoDorFaxService"
        MyLog.WriteEntry(StrTheMessage, EventLogEntryType.Information)
    End Sub

    ''' <summary>
    ''' Wraps a new GUID in braces, giving 38 characters in the form
    ''' {xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx}.
    ''' </summary>
    Public Function getGUID() As String
        Dim guid As String = "{" + System.Guid.NewGuid().ToString() + "}"
        Return guid
    End Function

    Public Function GetOSVersion() As String
        'Microsoft Windows 95			4.0
        'Microsoft Windows 98			4.10
        'Microsoft Windows Me			4.90
        'Microsoft Windows NT 3.51		3.51
        'Microsoft Windows NT 4.0		4.0
        'Microsoft Windows 2000			5.0
        'Microsoft Windows XP			5.1
        'Microsoft Windows 2003			5.2
        'Windows Vista/Windows 2008      6.0
        Dim OSStr As String = "Unknown"
        ' Every major version 6 maps to "Vista/Win2008Server". Major versions above 6, and 5 with
        ' a minor version above 2, fall through to "Unknown".
        Select Case System.Environment.OSVersion.Platform
            Case PlatformID.Win32S
                OSStr = "Win 3.1"
            Case PlatformID.Win32Windows
                Select Case System.Environment.OSVersion.Version.Minor
                    Case 0
                        OSStr = "Win95"
                    Case 10
                        OSStr = "Win98"
                    Case 90
                        OSStr = "WinME"
                    Case Else
                        OSStr = "Unknown"
                End Select
            Case PlatformID.Win32NT
                Select Case System.Environment.OSVersion.Version.Major
                    Case 3
                        OSStr = "NT 3.51"
                    Case 4
                        OSStr = "NT 4.0"
                    Case 5
                        Select Case System.Environment.OSVersion.Version.Minor
                            Case 0
                                OSStr = "Win2000"
                            Case 1
                                OSStr = "WinXP"
                            Case 2
                                OSStr = "Win2003"
                        End Select
                    Case 6
                        OSStr = "Vista/Win2008Server"
                    Case Else
                        OSStr = "Unknown"
                End Select
            Case Else
                OSStr = "Unknown"
                'win CE...
        End Select
        Return OSStr
    End Function

    ''' <summary>
    ''' Uploads one file with the Chilkat Ftp2 component, using the module's host and credentials.
    ''' Each failure is written to the event log and ends the call without throwing.
    ''' </summary>
    Public Sub FTPFile(ByVal StrFileToSendPathFileName As String, Optional ByVal StrRemoteDirectory As String = "", Optional ByVal StrRemoteFileName As String = "")
        Dim ftp As New Chilkat.Ftp2
        Dim bolsuccess As Boolean
        bolsuccess = ftp.UnlockComponent("CHILKAT_UNLOCK_CODE_PLACEHOLDER")
        If Not bolsuccess Then
            LogMessage(ftp.LastErrorText)
            Exit Sub
        End If
        ftp.Hostname = StrFtpHost
        ftp.Username = StrFtpUsername
        ftp.Password = StrFtpPassword
        ' Passive mode is on by default. Marker files in AppPath turn it off, turn on
        ' PassiveUseHostAddr or turn on EPSV, so the transfer mode can be changed without
        ' rebuilding.
        If System.IO.File.Exists(AppPath & "passive=false") Then
            ftp.Passive = False
        Else
            ftp.Passive = True
        End If
        If System.IO.File.Exists(AppPath & "passiveusehostaddr=true") Then
            ftp.PassiveUseHostAddr = True
        End If
        If System.IO.File.Exists(AppPath & "useepsv=true") Then
            ftp.UseEpsv = True
        End If
        bolsuccess = ftp.Connect()
        If Not bolsuccess Then
            LogMessage("Could not connect")
            LogMessage(ftp.LastErrorText)
            Exit Sub
        End If
        ' An empty remote directory uploads into the login directory. If the directory change
        ' fails, the session is disconnected before leaving.
        If StrRemoteDirectory <> "" Then
            bolsuccess = ftp.ChangeRemoteDir(StrRemoteDirectory)
            If Not bolsuccess Then
                LogMessage(ftp.LastErrorText)
                ftp.Disconnect()
                Exit Sub
            End If
        End If
        Dim StrTheRemoteFileName As String = ""
        ' With no remote name given, the local file name without its path is used on the server.
        If StrRemoteFileName = "" Then
            StrTheRemoteFileName = New IO.FileInfo(StrFileToSendPathFileName).Name
        Else
            StrTheRemoteFileName = StrRemoteFileName
        End If
        Try
            bolsuccess = ftp.PutFile(StrFileToSendPathFileName, StrTheRemoteFileName)
        Catch ex As Exception
            LogMessage("Windows Error with ftp.PutFile command")
        End Try
        If Not bolsuccess Then
            LogMessage("Error uploading file")
            LogMessage(ftp.LastErrorText)
            ftp.Disconnect()
            Exit Sub
        End If
        ftp.Disconnect()
    End Sub
End Module
