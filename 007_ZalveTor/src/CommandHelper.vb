' Turns a flat argument array of alternating parameter names and values into a lookup table and a
' filled IShuttleConfig, and prints the usage text. ParseCommandArguments first scans the pairs
' for the mode, then hands each pair to AddCommandArguments. That method records the pair in the
' table and passes it to AddToUserConfig. AddToUserConfig sets the settings shared by every mode,
' then forwards the same pair to the List, Push or Pull router picked by the current mode, so one
' name such as the remote folder lands in a different setting per mode. CommandArguments must be
' set before parsing.
Imports System.Text
Imports NorteTor.Config
Imports CyveLor
Imports CyveLor.Utils

Public Class CommandHelper
    Inherits Helper

#Region "Variables"

    ''' <summary>
    ''' Raw arguments as alternating name and value entries; read only inside this class and written
    ''' by callers through the property setter.
    ''' </summary>
    Private _commandArguments As String() = Nothing
    ''' <summary>
    ''' Names, upper-cased by ParseCommandArguments, mapped to their raw values; it stays Nothing
    ''' until the first AddCommandArguments call, so readers of ParamsAndValues must expect Nothing
    ''' when no arguments were given.
    ''' </summary>
    Private _paramsAndValues As Hashtable = Nothing
    ''' <summary>
    ''' Created together with the helper, so the config exists even when no arguments are parsed;
    ''' every recognised parameter writes into this one instance.
    ''' </summary>
    Private _userConfig As IShuttleConfig = New UserConfig
    ''' <summary>
    ''' Chooses which mode-specific router AddToUserConfig uses; set by the second constructor or by
    ''' the mode parameter.
    ''' </summary>
    Private _mode As TransferModes

#End Region

#Region "Properties"

    ''' <summary>
    ''' The getter is Private, so callers can supply arguments through this property but cannot read
    ''' them back.
    ''' </summary>
    Public Property CommandArguments As String()
        Private Get
            Return _commandArguments
        End Get
        Set(value As String())
            _commandArguments = value
        End Set
    End Property

    ''' <summary>
    ''' List of parameters and corresponding values given by the user
    ''' </summary>
    Public ReadOnly Property ParamsAndValues() As Hashtable
        Get
            Return _paramsAndValues
        End Get
    End Property

    ''' <summary>
    ''' Configuration of user
    ''' </summary>
    Public ReadOnly Property UserConfig As IShuttleConfig
        Get
            Return _userConfig
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Command Helper object
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Command Helper object
    ''' </summary>
    Public Sub New(mode As TransferModes)
        ' Presetting the mode lets mode-specific parameters route correctly even when the
        ' arguments carry no mode pair; a mode pair parsed later overrides it.
        MyBase.New()
        _mode = mode
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Parse commands and give the parameters and corresponding values
    ''' </summary>
    Public Sub ParseCommandArguments()
        Try
            ' An empty array parses to nothing and leaves ParamsAndValues as Nothing.
            If CommandArguments.Length > 0 Then
                ' The /MODE pair is read first, so the parameters given before it are routed
                ' under its mode too.
                For cmdCount As Integer = 0 To CommandArguments.Length - 2 Step 2
                    ' The loop stops at Length - 2, so cmdCount + 1 is always a valid index; with
                    ' five entries it checks only indexes 0 and 2, and the dangling last entry is
                    ' left for the second loop to reject.
                    If CommandArguments(cmdCount).ToUpper() = Param_Mode Then _mode = GetModeFromString(CommandArguments(cmdCount + 1))
                Next
                For cmdCount As Integer = 0 To CommandArguments.Length - 1 Step 2
                    ' Guards the value slot: with five entries the loop visits 0, 2 and 4, and at
                    ' 4 the check 5 >= 6 fails, so an odd-length array throws only after the first
                    ' two pairs have already been added.
                    If CommandArguments.Length >= cmdCount + 2 Then
                        ' Names are upper-cased before both storage and matching against the
                        ' parameter constants; values are passed through unchanged.
                        AddCommandArguments(CommandArguments(cmdCount).ToUpper(), CommandArguments(cmdCount + 1))
                    Else
                        Throw New ACHandledException("Error in parsing parameters and values. Please check all the parameters and their values are provided.")
                    End If
                Next
            End If
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Add parameters and corresponding values
    ''' </summary>
    Public Sub AddCommandArguments(key As String, value As String)
        ' The table is created lazily, so a helper that never receives a pair keeps
        ' ParamsAndValues as Nothing.
        If _paramsAndValues Is Nothing Then
            _paramsAndValues = New Hashtable
        End If
        ' Hashtable.Add throws ArgumentException on a repeated key, so giving the same parameter
        ' twice fails here before the config is touched.
        _paramsAndValues.Add(key, value)

        ' Each pair goes to the config as well as to the table, so pairs added by calling
        ' AddCommandArguments directly configure the helper the same way parsed ones do.
        AddToUserConfig(key, value)
    End Sub

    ''' <summary>
    ''' Shared settings (mode, shuttle section name, URL, user and password) are set whatever the
    ''' mode; the pair is then offered to the mode router as well, which ignores names it does not
    ''' recognise.
    ''' </summary>
    Private Sub AddToUserConfig(key As String, value As String)
        Select Case key
            Case Param_Mode
                _mode = GetModeFromString(value)
            Case Param_LogShuttleName
                _userConfig.SectionName = value
            Case Param_Url
                _userConfig.URL = value
            Case Param_UserId
                _userConfig.UserName = value
            Case Param_UserPwd
                _userConfig.Password = value
        End Select

        ' The mode is checked again after the switch above, so the /MODE pair itself already
        ' routes under the new mode. Mode-specific parameters added before /MODE are routed
        ' under the mode current at that time; ParseCommandArguments sets it from /MODE first.
        Select Case _mode
            ' Any mode value other than List, Push or the two pull modes forwards nothing, so only
            ' the shared settings apply.
            Case TransferModes.List
                AddToListConfig(key, value)
            Case TransferModes.Push
                AddToPushConfig(key, value)
            ' Both pull variants share one router, so single-file and mask pulls accept the same
            ' parameters.
            Case TransferModes.Pull_Mask, TransferModes.Pull_Single
                AddToPullConfig(key, value)
        End Select
    End Sub

    ''' <summary>
    ''' In list mode the remote folder and search pattern fill the pull-side settings that
    ''' ListCommandBehaviour reads; the file-extension and search-pattern names both write
    ''' PullSearchPattern, so when both are given the later pair wins.
    ''' </summary>
    Private Sub AddToListConfig(key As String, value As String)
        Select Case key
            Case Param_RemoteFolder
                _userConfig.RemotePullFolder = value
            Case Param_FileExt, Param_SearchPattern
                _userConfig.PullSearchPattern = value
        End Select
    End Sub

    Private Sub AddToPushConfig(key As String, value As String)
        Select Case key
            Case Param_ChunkSize
                ' The chunk size goes through ValidateChunkSize, the same call the pull router
                ' makes, so both modes treat the value alike.
                _userConfig.FileChunkSize = ValidateChunkSize(value)
            Case Param_SearchPattern
                _userConfig.PushSearchPattern = value
            Case Param_MatchPattern
                _userConfig.PushMatchPattern = value
            Case Param_RenameExpr
                _userConfig.PushRenPattern = value
            ' Encryption settings are written for both the push and the pull direction, not only
            ' for push.
            Case Param_EncrDecrLevel
                SetEncryptionLevel(value)
            Case Param_FilePath
                _userConfig.PushDirectory = value
            Case Param_RemoteFolder
                _userConfig.RemotePushFolder = value
            Case Param_ArchiveMode
                ' Stored as given, with no range check here.
                _userConfig.ArchiveMode = value
            Case Param_Compress
                ' Only the exact text "1" turns compression on; "0", "true", " 1" or an empty
                ' value all turn it off.
                If value = "1" Then
                    _userConfig.CompressBeforePush = True
                Else
                    _userConfig.CompressBeforePush = False
                End If

            Case Param_MaxFileCompress
                ' Assigned as given, without the ValidateChunkSize step applied to the chunk size.
                Me._userConfig.MaxFilesToCompress = value
        End Select
    End Sub

    ''' <summary>
    ''' Mirrors the push router but writes the pull-side settings, and takes the local directory and
    ''' decompress flag in place of the file path, archive mode and compression.
    ''' </summary>
    Private Sub AddToPullConfig(key As String, value As String)
        Select Case key
            Case Param_ChunkSize
                _userConfig.FileChunkSize = ValidateChunkSize(value)
            Case Param_SearchPattern
                _userConfig.PullSearchPattern = value
            Case Param_MatchPattern
                _userConfig.PullMatchPattern = value
            Case Param_RenameExpr
                _userConfig.PullRenPattern = value
            Case Param_EncrDecrLevel
                SetEncryptionLevel(value)
            Case Param_LocalDir
                _userConfig.PullDirectory = value
            Case Param_RemoteFolder
                _userConfig.RemotePullFolder = value
            Case Param_Decompress
                ' As with compression, only the exact text "1" enables decompression.
                If value = "1" Then
                    _userConfig.DecompressAfterPull = True
                Else
                    _userConfig.DecompressAfterPull = False
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Always sets push and pull together, so both directions agree whichever mode called it.
    ''' Codes: "1" encrypts with "3DES", "2" encrypts with "AES", "3" decrypts with an empty
    ''' algorithm name, and any other text, including an empty value, turns both off.
    ''' </summary>
    Private Sub SetEncryptionLevel(value As String)
        Select Case value
            Case "1"
                _userConfig.PushEncryptDecrypt = EncryptDecrypt.Encrypt
                _userConfig.PushEncryptionLevel = "3DES"
                _userConfig.PullEncryptDecrypt = EncryptDecrypt.Encrypt
                _userConfig.PullEncryptionLevel = "3DES"
            Case "2"
                _userConfig.PushEncryptDecrypt = EncryptDecrypt.Encrypt
                _userConfig.PushEncryptionLevel = "AES"
                _userConfig.PullEncryptDecrypt = EncryptDecrypt.Encrypt
                _userConfig.PullEncryptionLevel = "AES"
            Case "3"
                _userConfig.PushEncryptDecrypt = EncryptDecrypt.Decrypt
                _userConfig.PushEncryptionLevel = ""
                _userConfig.PullEncryptDecrypt = EncryptDecrypt.Decrypt
                _userConfig.PullEncryptionLevel = ""
            Case Else
                _userConfig.PushEncryptDecrypt = EncryptDecrypt.None
                _userConfig.PushEncryptionLevel = ""
                _userConfig.PullEncryptDecrypt = EncryptDecrypt.None
                _userConfig.PullEncryptionLevel = ""
        End Select
    End Sub

    ''' <summary>
    ''' Writes a fixed usage text to the console; only the assembly version, read from the executing
    ''' assembly at call time, varies. It reads no parsed arguments, so it can run before or without
    ''' ParseCommandArguments.
    ''' </summary>
    Public Sub GetCommandHelp()
        Try
            Dim sb As New StringBuilder

            Dim assem As System.Reflection.Assembly
            assem = System.Reflection.Assembly.GetExecutingAssembly

            sb.AppendLine("This is the help information to explain the usage of the ""ZalveTor.exe"" command, parameters and output for AtlasConnect <" + assem.GetName().Version.ToString() + ">.")
            sb.AppendLine()
            sb.AppendLine("To execute the command, the user has to navigate to the installed AC client directory on the Command Prompt, type the following command and press the Enter-key on the keyboard:")
            sb.AppendLine("ZalveTor.exe  <Param> <Value> <Param> <Value> …")
            sb.AppendLine("where, <Param> is the name of the parameter and <Value> is the value of the corresponding parameter.")
            sb.AppendLine()
            sb.AppendLine("The command line can be executed in any of the following modes: ""LIST"", ""PUSH"", ""PULL"" or ""TESTSHUTTLE"".")
            sb.AppendLine()
            sb.AppendLine("For each mode, the common parameters are:")
            sb.AppendLine("/MODE – Mode of execution of the command. Can be either ""LIST"", ""PUSH"", ""PULL"" or ""TESTSHUTTLE"" – Required")
            sb.AppendLine("For the modes ""LIST"", ""PUSH"" and ""PULL"", the additional common parameters are:")
            sb.AppendLine("/URL – URL of the server where the AC server-application is running – Required")
            sb.AppendLine("/USERID – Name of the server user whose credentials are validated while performing the search for files – Required")
            sb.AppendLine("/USERPWD – Password of the server user whose credentials are validated while performing the search for files – Required")
            sb.AppendLine()
            sb.AppendLine("The parameters specific to each mode and the output for the mode are described below:")
            sb.AppendLine("Mode: ""LIST""")
            sb.AppendLine("Valid parameters:")
            sb.AppendLine("/FILEEXT – File extension to search by – Optional")
            sb.AppendLine("/REMOTEFOLDER – Complete path to the remote folder on the server which is to be searched for the list of contained files. Default value is the user’s OUTBOX folder –Optional")
            sb.AppendLine("OUTPUT: Files present in the folder specified as the value of /REMOTEFOLDER parameter are listed on the console. ")
            sb.AppendLine()
            sb.AppendLine("Mode: ""PUSH""")
            sb.AppendLine("Valid parameters:")
            sb.AppendLine("/FILEPATH – Local path of the file to be pushed – Required")
            sb.AppendLine("/CHUNKSIZE – The maximum size (in bytes) of each chunk of data to be transferred during file transfer. Default value is ""100000"" – Optional")
            sb.AppendLine("/REMOTEFOLDER – Complete path to the remote folder on the server to which the local file is to be pushed " + vbTab + "– Required")
            sb.AppendLine("/MATCHPATTERN – For the file to be pushed, regular expression to use for splitting the file name in parts and matching with the file name. Default value is ""^([\w-]+)(\.)(\w+)"" – Optional")
            sb.AppendLine("/RENAMEEXPR – Regular expression to use for renaming the pushed file. Default value is ‘$1$2$3"" – Optional")
            sb.AppendLine("/ARCHIVEMODE – Mode of archival of file once it is pushed. Available options:")
            sb.AppendLine("0: Archive files to subdirectory <FILEPATH>/Archive/YYYYMMDD")
            sb.AppendLine("1: Archive files to subdirectory <FILEPATH>/Archive")
            sb.AppendLine("2: No Archival, file will be deleted after Push")
            sb.AppendLine("3: Archive files to subdirectory <FILEPATH>/Archive/YYYYMMDD.ZIP")
            sb.AppendLine("4: Archive files to subdirectory <FILEPATH>/Archive/Archive.ZIP")
            sb.AppendLine("Default value is ""0"" – Optional")
            sb.AppendLine("/COMPRESS – Whether file(s) needs to be compressed to a zipped-file before pushing. Available options:")
            sb.AppendLine("0: Do not zip before pushing.")
            sb.AppendLine("1: Zip file(s) present in /FILEPATH before pushing.")
            sb.AppendLine("Default value is ""0"" – Optional")
            sb.AppendLine("OUTPUT: The file, specified by the parameter /FILEPATH, is pushed to the server folder specified by the parameter /REMOTEFOLDER. ")
            sb.AppendLine()
            sb.AppendLine("Mode: ""PULL""")
            sb.AppendLine("Valid parameters:")
            sb.AppendLine("/REMOTEFILENAME – Name of the single remote file to be pulled – Optional")
            sb.AppendLine("/REMOTEFOLDER – Complete path of the remote folder on the server from which the file is to be pulled – Required")
            sb.AppendLine("/LOCALDIR – Complete path of the local folder on the client where the pulled file is to be stored – Required")
            sb.AppendLine("/CHUNKSIZE – The maximum size (in bytes) of each chunk of data to be transferred during file transfer. Default value is ""100000"" – Optional")
            sb.AppendLine("MATCHPATTERN – For the file to be pushed, regular expression to use for splitting the file name in parts and matching with the file name. Default value is ""^([\w-]+)(\.)(\w+)"" – Optional")
            sb.AppendLine("/RENAMEEXPR – Regular expression to use for renaming the pushed file. Default value is ‘$1$2$3"" – Optional")
            sb.AppendLine("/DECOMPRESS" + vbTab + "For the file to be decompressed after pull. Available options:")
            sb.AppendLine("0: Do not decompress")
            sb.AppendLine("1: Decompress")
            sb.AppendLine("Default value is ""0"" – Optional")
            sb.AppendLine("/SEARCHPATTERN – Search pattern to search by for file names before pulling. (Default value is *.*) – Optional")
            sb.AppendLine("OUTPUT: The remote file, specified by the parameter /REMOTEFILENAME, is pulled from the remote folder specified by the parameter /REMOTEFOLDER and stored in the local folder, specified by the parameter /LOCALDIR. ")
            sb.AppendLine()
            sb.AppendLine("Mode: ""TESTSHUTTLE""")
            sb.AppendLine("/SHUTTLE – Name of shuttle whose operation is to be tested – Required")
            sb.AppendLine("OUTPUT: The shuttle, whose name is provided in the /SHUTTLE parameter, is run based on its current configurations.")

            ' The whole text is built first and written in a single call.
            Console.WriteLine(sb.ToString())
        Catch
            Throw
        End Try
    End Sub

#End Region

End Class
