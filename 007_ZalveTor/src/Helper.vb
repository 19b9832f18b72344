' Holds the shared vocabulary for transfer commands: the TransferModes enum, command-line switch
' names, required/optional status markers and configuration key names. CommandBase inherits it, so
' these members are visible there without qualification. Two shared helpers check a chunk-size
' argument and find a running executable's path by joining WMI process data with the .NET process
' list. GetModeFromString turns a mode word into a TransferModes value and is used by CommandBase
' when it logs failures.
Imports System.IO
Imports System.IO.Compression
Imports NorteTor
Imports CyveLor
Imports CyveLor.Utils
Imports System.Management

Public Class Helper


    ''' <summary>
    ''' The numeric values are explicit. GetModeFromString never returns Pull_Single.
    ''' </summary>
    Public Enum TransferModes
        Push = 0
        Pull_Single = 1
        Pull_Mask = 2
        List = 3
        TestShuttle = 4
    End Enum

#Region " Constants "

#Region " Input Parameters "
    ''' <summary>
    ''' These strings are the keys of CommandBase.ParamsAndValues and of each command's
    ''' RequiredParamItems.
    ''' </summary>
    Public Const Param_Mode As String = "/MODE"
    Public Const Param_Url As String = "/URL"
    Public Const Param_UserId As String = "/USERID"
    Public Const Param_UserPwd As String = "/USERPWD"
    Public Const Param_FileExt As String = "/FILEEXT"
    Public Const Param_RemoteFolder As String = "/REMOTEFOLDER"
    Public Const Param_FilePath As String = "/FILEPATH"
    Public Const Param_ChunkSize As String = "/CHUNKSIZE"
    Public Const Param_MatchPattern As String = "/MATCHPATTERN"
    Public Const Param_RenameExpr As String = "/RENAMEEXPR"
    Public Const Param_ArchiveMode As String = "/ARCHIVEMODE"
    Public Const Param_Compress As String = "/COMPRESS"
    Public Const Param_MaxFileCompress As String = "/MAXFILECOMPRESS"
    Public Const Param_EncrDecrLevel As String = "/ENCRDECRLEVEL"
    Public Const Param_RemoteFileName As String = "/REMOTEFILENAME"
    Public Const Param_LocalDir As String = "/LOCALDIR"
    Public Const Param_Decompress As String = "/DECOMPRESS"
    Public Const Param_SearchPattern As String = "/SEARCHPATTERN"

#End Region


#Region "LogParams"
    Public Const Param_Shuttle As String = "/SHUTTLE"
    Public Const Param_LogShuttleName As String = "/LOGSHUTTLENAME"

#End Region

#Region "Required Parameter"
    ''' <summary>
    ''' The status of each command's parameters: CommandBase compares it with Status_Required when
    ''' checking required parameters.
    ''' </summary>
    Protected Const Status_Required As String = "1"
    ''' <summary>
    ''' CommandBase's validation only tests for Status_Required, so any other status value, this one
    ''' included, counts as optional.
    ''' </summary>
    Protected Const Status_Optional As String = "0"
#End Region

#Region " Configuration Constants "

    'Shuttle and Common Configuration'
    Protected Const Config_UserName As String = "USER_NAME"
    ''' <summary>
    ''' These are lookup keys for configuration entries and must match the stored names exactly.
    ''' </summary>
    Protected Const Config_UserPassword As String = "USER_PASSWORD"
    Protected Const Config_ChunkSize As String = "FILE_CHUNK_SIZE"
    Protected Const Config_Url As String = "URL"

    'XDR Configuration'
    Protected Const Config_ProvideAndRegisterDocumentset As String = "PROVIDE_AND_REGISTER_DOCUMENTSET"
    Protected Const Config_RegistryStoredQuery As String = "REGISTRY_STORED_QUERY"
    Protected Const Config_RetrieveDocumentSet As String = "RETRIEVE_DOCUMENTSET"
    Protected Const Config_XdsTemplate As String = "XDS_TEMPLATE"
    Protected Const Config_PatientId As String = "PATIENTID"

    'TranslogMode'
    Protected Const Config_DebugMode As String = "DEBUG_MODE"
    Protected Const Config_TranslogMode As String = "TRANSLOG_MODE"
    Protected Const Config_ExceptionsMode As String = "EXCEPTIONS_MODE"

    'Push Configuration'
    Protected Const Config_PushFiles As String = "PUSH_FILES"
    Protected Const Config_PullFiles As String = "PULL_FILES"
    Protected Const Config_PushDirectory As String = "PUSH_DIRECTORY"
    Protected Const Config_ArchiveDirectory As String = "ARCHIVE_DIRECTORY"
    Protected Const Config_PushSearchPattern As String = "PUSH_SEARCH_PATTERN"
    Protected Const Config_PushProcessInterval As String = "PUSH_PROCESS_INTERVAL"
    Protected Const Config_PushMatchExpr As String = "PUSH_MATCH_EXPR"
    Protected Const Config_PushFileExpr As String = "PUSH_FILE_EXPR"
    Protected Const Config_ArchiveMode As String = "ARCHIVE_MODE"
    Protected Const Config_CompressBeforePush As String = "COMPRESS_BEFORE_PUSH"
    Protected Const Config_MaxFilesToCompress As String = "MAX_FILES_TO_COMPRESS"
    Protected Const Config_ThresholdLimitToArchive As String = "THRESHOLD_LIMIT_TO_ARCHIVE"
    Protected Const Config_EnableXdsPush As String = "ENABLE_XDS_PUSH"
    Protected Const Config_PushHoldDownLoop As String = "PUSH_HOLD_DOWN_LOOP"
    Protected Const Config_PushEncryptNone As String = "PUSH_ENCRYPTNONE"
    Protected Const Config_PushEncryptFile As String = "PUSH_ENCRYPTFILE"
    Protected Const Config_PushDecryptFile As String = "PUSH_DECRYPTFILE"
    Protected Const Config_PushEncryptionLevel As String = "PUSH_ENCRYPTION_LEVEL"


    'Pull Configuration'
    Protected Const Config_PullHoldDownLoop As String = "PULL_HOLD_DOWN_LOOP"
    Protected Const Config_PullDirectory As String = "PULL_DIRECTORY"
    Protected Const Config_PullTempExt As String = "PULL_TEMP_EXT"
    ''' <summary>
    ''' Unlike its neighbours, this key has no PULL_ prefix, so lookups must use it exactly as
    ''' written.
    ''' </summary>
    Protected Const Config_PullTempExtAppend As String = "TEMPORARYEXTENSIONAPPEND"
    Protected Const Config_PullSearchPattern As String = "PULL_SEARCH_PATTERN"
    Protected Const Config_PullProcessInterval As String = "PULL_PROCESS_INTERVAL"
    Protected Const Config_PullMatchExpr As String = "PULL_MATCH_EXPR"
    Protected Const Config_PullFileExpr As String = "PULL_FILE_EXPR"
    Protected Const Config_DecompressAfterPull As String = "DECOMPRESS_AFTER_PULL"
    Protected Const Config_EnableXdsPull As String = "ENABLE_XDS_PULL"
    Protected Const Config_PullEncryptNone As String = "PULL_ENCRYPTNONE"
    Protected Const Config_PullEncryptFile As String = "PULL_ENCRYPTFILE"
    Protected Const Config_PullDecryptFile As String = "PULL_DECRYPTFILE"
    Protected Const Config_PullEncryptionLevel As String = "PULL_ENCRYPTION_LEVEL"

    'Site Configuration'
    Protected Const Config_SiteId As String = "SITE_ID"
    Protected Const Config_PrimeSiteContact As String = "PRIME_SITE_CONTACT"
    Protected Const Config_SitePhone As String = "SITE_PHONE"
    Protected Const Config_RemotePullFolder As String = "REMOTE_PULL_FOLDER"
    Protected Const Config_RemotePushFolder As String = "REMOTE_PUSH_FOLDER"
#End Region

#End Region

    ''' <summary>
    ''' Accepts any text that IsNumeric accepts, rounds it to a Long with CLng (banker's rounding),
    ''' and throws above 100000. Examples: " 250 " returns 250, "12.5" returns 12, "100001" throws,
    ''' and "-5" passes both checks and returns -5.
    ''' </summary>
    Public Shared Function ValidateChunkSize(ByVal ChunkSize As String) As Long

        Try
            If Not IsNumeric(ChunkSize) Then
                Throw New InvalidCastException("The Chunk Size must be a numeric integer.")
            End If

            ' Assigning the Long back to the String parameter stores its digits, so the comparison
            ' that follows works on the rounded value.
            ChunkSize = CLng(ChunkSize)

            If ChunkSize > 100000 Then
                Throw New InvalidCastException("Chunk Size should not be more than 100,000 bytes.")
            End If

            Return CLng(ChunkSize)
        Catch
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Takes a snapshot of every process through WMI and scans each joined record for the text
    ''' processName + ".exe". Returns the text after the first equals sign of the matching segment,
    ''' or "Empty" when no record matches.
    ''' </summary>
    Public Shared Function GetApplicationExePath(ByVal processName As String) As String

        Dim exePath As String = Nothing
        Dim query As String = "SELECT ProcessId, ExecutablePath, CommandLine FROM Win32_Process"

        Using searcher As New ManagementObjectSearcher(query)
            Using wmiProcesses As ManagementObjectCollection = searcher.Get()
                Dim processlist = System.Diagnostics.Process.GetProcesses()
                ' Inner join on process id: the WMI ProcessId is a UInt32, so it is converted to
                ' Integer to match Process.Id, and processes present in only one list are dropped.
                For Each p As Object In From pr In processlist Join wmiProcess As ManagementObject In wmiProcesses.Cast(Of ManagementObject)() On pr.Id Equals CInt(CUInt(wmiProcess("ProcessId"))) Select New With {.Process = pr, .Path = CStr(wmiProcess("ExecutablePath")), .CommandLine = CStr(wmiProcess("CommandLine"))}
                    ' The anonymous object's ToString lists its Process, Path and CommandLine
                    ' properties as "name = value" pairs separated by commas, which this split
                    ' separates.
                    For Each s As String In p.ToString().Split(","c)
                        If s.Contains(processName + ".exe") Then
                            exePath = s.Split("="c)(1)
                            ' Leaves only the inner loop, so a later matching process overwrites
                            ' the path; the last match wins.
                            Exit For
                        End If

                    Next

                Next
            End Using
        End Using
        ' Callers get the literal "Empty" rather than Nothing or blank text.
        If String.IsNullOrWhiteSpace(exePath) Then
            exePath = "Empty"
        End If
        Return exePath

    End Function

    ''' <summary>
    ''' Matching ignores case because of ToUpper. LIST and LISTPROXY both map to List, PULL maps to
    ''' Pull_Mask, and any other word throws InvalidConstraintException. Example: "push" becomes
    ''' PUSH and returns Push.
    ''' </summary>
    Protected Function GetModeFromString(ByVal mode As String) As TransferModes

        Select Case mode.ToUpper
            Case "LIST"
                Return TransferModes.List
            Case "PUSH"
                Return TransferModes.Push
            Case "PULL"
                Return TransferModes.Pull_Mask
            Case "TESTSHUTTLE"
                Return TransferModes.TestShuttle
            Case "LISTPROXY"
                Return TransferModes.List
            Case Else
                Throw New InvalidConstraintException("Invalid mode selected.")
        End Select

    End Function


End Class
