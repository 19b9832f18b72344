' Loads one named configuration section into a NameValueCollection when constructed, then exposes
' each entry as a typed read-only property. Each section-backed getter passes the stored text to
' AtlasConnectEncryption.Encryption.Decrypt. If that call throws, or the decrypted text fails
' conversion, the getter falls back to the raw text. A section can therefore mix encrypted and
' plain entries. Nothing is cached: every read looks the key up and decrypts it again.
' ShuttleInstallId and ActivateIheITI do not use the section at all.
Imports System.Configuration
Public Class ServiceConfig
    ''' <summary>
    ''' Set only by the constructor. If the named section is absent this is Nothing, and every
    ''' section-backed getter then throws NullReferenceException from both its Try and its Catch, so
    ''' the error reaches the caller.
    ''' </summary>
    Private mSettings As Specialized.NameValueCollection
    ''' <summary>
    ''' mSection keeps the name passed to the constructor and is returned unchanged by SectionName.
    ''' </summary>
    Private mSection, mUserName, mPassword, mShuttleInstallId As String
    Private mFileChunkSize As Integer
    Private mURL As String
    Private mDebugMode As Boolean
    Private mExceptionsMode As Boolean
    Private mTransExcepMode As Boolean

    Private mPushFiles As Boolean
    Private mPullFiles As Boolean
    Private mActivateIheITI As Boolean
    Private mPushSearchPattern As String
    Private mPushDirectory As String
    Private mIntervalPush As Integer
    Private mPushMatchPattern As String
    Private mPushRenPattern As String
    Private mArchiveMode As String
    Private mCompressBeforePush As Boolean
    Private mEnableXdsbPush As Boolean
    Private mAlwaysSequential As Boolean
    Private mDecompressAfterPull As Boolean
    Private mEnableXdsbPull As Boolean
    Private mPullDirectory As String
    Private mPullTempExt As String
    Private mPullSearchPattern As String
    Private mIntervalPull As Integer
    Private mPullMatchPattern As String
    Private mPullRenPattern As String

    Private mRemotePushFolder As String
    Private mRemotePullFolder As String
    Private mPushHoldDownLoop As Integer
    Private mPullHoldDownLoop As Integer

    ''' <summary>
    ''' Returns the requested name even when no such section was found, so a non-empty value does
    ''' not prove the settings loaded.
    ''' </summary>
    Public ReadOnly Property SectionName() As String
        Get
            Return mSection
        End Get
    End Property

    ''' <summary>
    ''' Integer getters try Decrypt first, then convert with CInt. For example, plain text "30"
    ''' makes Decrypt throw or yields text CInt cannot use, and the Catch returns CInt("30") = 30.
    ''' Non-numeric raw text such as "abc" makes the Catch's CInt throw InvalidCastException out of
    ''' the property.
    ''' </summary>
    Public ReadOnly Property IntervalPull() As Integer
        Get
            Try
                Return CInt(AtlasConnectEncryption.Encryption.Decrypt(mSettings("PULL_PROCESS_INTERVAL")))
            Catch
                ' Reached both when Decrypt throws and when CInt rejects the decrypted text,
                ' because the Try covers the conversion too.
                Return CInt(mSettings("PULL_PROCESS_INTERVAL"))
            End Try
        End Get
    End Property

    ''' <summary>
    ''' String getters return the decrypted text when Decrypt succeeds, otherwise the stored text
    ''' exactly as written. No trimming or validation is applied, so callers receive paths and
    ''' patterns verbatim.
    ''' </summary>
    Public ReadOnly Property PushDirectory() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PUSH_DIRECTORY"))
            Catch
                Return mSettings("PUSH_DIRECTORY")
            End Try
        End Get
    End Property

    Public ReadOnly Property PullSearchPattern() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PULL_SEARCH_PATTERN"))
            Catch
                Return mSettings("PULL_SEARCH_PATTERN")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The key is looked up as FILE_CHUNCK_SIZE, spelled exactly so. A configuration entry spelled
    ''' any other way is not found by this lookup.
    ''' </summary>
    Public ReadOnly Property FileChunkSize() As Integer
        Get
            Try
                Return CInt(AtlasConnectEncryption.Encryption.Decrypt(mSettings("FILE_CHUNCK_SIZE")))
            Catch
                Return CInt(mSettings("FILE_CHUNCK_SIZE"))
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Credentials follow the same fallback, so an unencrypted user name in the section is returned
    ''' as is.
    ''' </summary>
    Public ReadOnly Property UserName() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("USER_NAME"))
            Catch
                Return mSettings("USER_NAME")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The stored password is decrypted again on every read rather than held in a field. A
    ''' plain-text value that Decrypt rejects is handed back unchanged.
    ''' </summary>
    Public ReadOnly Property Password() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("USER_PASSWORD"))
            Catch
                Return mSettings("USER_PASSWORD")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Performs no configuration lookup and no decryption; each read returns whatever
    ''' CyveLor.Utils.DriveSerial() returns at that moment.
    ''' </summary>
    Public ReadOnly Property ShuttleInstallId() As String
        Get
            Return CyveLor.Utils.DriveSerial()
        End Get
    End Property

    Public ReadOnly Property URL() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("URL"))
            Catch
                Return mSettings("URL")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' This endpoint and the two that follow each read their own key independently of URL, so all
    ''' three must be configured separately.
    ''' </summary>
    Public ReadOnly Property ProvideAndRegisterUrl() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PROVIDE_AND_REGISTER_DOCUMENTSET"))
            Catch
                Return mSettings("PROVIDE_AND_REGISTER_DOCUMENTSET")
            End Try
        End Get
    End Property

    Public ReadOnly Property RegistryStoredQueryUrl() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("REGISTRY_STORED_QUERY"))
            Catch
                Return mSettings("REGISTRY_STORED_QUERY")
            End Try
        End Get
    End Property

    Public ReadOnly Property RetrieveDocumentSetUrl() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("RETRIEVE_DOCUMENTSET"))
            Catch
                Return mSettings("RETRIEVE_DOCUMENTSET")
            End Try
        End Get
    End Property
    Public ReadOnly Property PatientId() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PATIENTID"))
            Catch
                Return mSettings("PATIENTID")
            End Try
        End Get
    End Property
    Public ReadOnly Property PullDirectory() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PULL_DIRECTORY"))
            Catch
                Return mSettings("PULL_DIRECTORY")
            End Try
        End Get
    End Property
    Public ReadOnly Property PullTempExt() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PULL_TEMP_EXT"))
            Catch
                Return mSettings("PULL_TEMP_EXT")
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Boolean getters use CBool. It accepts "True" or "False" in any letter case, and numeric text
    ''' where "0" gives False and other numbers give True. Any other raw text makes the Catch throw
    ''' InvalidCastException out of the property.
    ''' </summary>
    Public ReadOnly Property PullFiles() As Boolean
        Get
            Try
                Return CBool(AtlasConnectEncryption.Encryption.Decrypt(mSettings("PULL_FILES")))
            Catch
                Return CBool(mSettings("PULL_FILES"))
            End Try
        End Get
    End Property
    Public ReadOnly Property DecompressAfterPull() As Boolean
        Get
            Try
                Return CBool(AtlasConnectEncryption.Encryption.Decrypt(mSettings("DECOMPRESS_AFTER_PULL")))
            Catch
                Return CBool(mSettings("DECOMPRESS_AFTER_PULL"))
            End Try
        End Get
    End Property
    Public ReadOnly Property PushFiles() As Boolean
        Get
            Try
                Return CBool(AtlasConnectEncryption.Encryption.Decrypt(mSettings("PUSH_FILES")))
            Catch
                Return CBool(mSettings("PUSH_FILES"))
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Same Boolean rules. The value is re-read on every access, so callers checking it repeatedly
    ''' pay for a decrypt attempt each time.
    ''' </summary>
    Public ReadOnly Property AlwaysSequential() As Boolean
        Get
            Try
                Return CBool(AtlasConnectEncryption.Encryption.Decrypt(mSettings("ALWAYS_SEQUENTIAL")))
            Catch
                Return CBool(mSettings("ALWAYS_SEQUENTIAL"))
            End Try
        End Get
    End Property
    Public ReadOnly Property CompressBeforePush() As Boolean
        Get
            Try
                Return CBool(AtlasConnectEncryption.Encryption.Decrypt(mSettings("COMPRESS_BEFORE_PUSH")))
            Catch
                Return CBool(mSettings("COMPRESS_BEFORE_PUSH"))
            End Try
        End Get
    End Property
    Public ReadOnly Property XdsTemplate() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("XDS_TEMPLATE"))
            Catch
                Return mSettings("XDS_TEMPLATE")
            End Try
        End Get
    End Property
    Public ReadOnly Property EnableXdsPush() As Boolean
        Get
            Try
                Return CBool(AtlasConnectEncryption.Encryption.Decrypt(mSettings("ENABLE_XDS_PUSH")))
            Catch
                Return CBool(mSettings("ENABLE_XDS_PUSH"))
            End Try
        End Get
    End Property
    Public ReadOnly Property EnableXDSPull() As Boolean
        Get
            Try
                Return CBool(AtlasConnectEncryption.Encryption.Decrypt(mSettings("ENABLE_XDS_PULL")))
            Catch
                Return CBool(mSettings("ENABLE_XDS_PULL"))
            End Try
        End Get
    End Property
    Public ReadOnly Property PushSearchPattern() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PUSH_SEARCH_PATTERN"))
            Catch
                Return mSettings("PUSH_SEARCH_PATTERN")
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Same integer fallback as IntervalPull. No range check is made here, so zero or negative
    ''' values pass through to callers.
    ''' </summary>
    Public ReadOnly Property MaxFilesToCompress() As Integer
        Get
            Try
                Return CInt(AtlasConnectEncryption.Encryption.Decrypt(mSettings("MAX_FILES_TO_COMPRESS")))
            Catch
                Return CInt(mSettings("MAX_FILES_TO_COMPRESS"))
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returned exactly as configured; any unit or minimum is up to the consumer, since this getter
    ''' only converts text to Integer.
    ''' </summary>
    Public ReadOnly Property IntervalPush() As Integer
        Get
            Try
                Return CInt(AtlasConnectEncryption.Encryption.Decrypt(mSettings("PUSH_PROCESS_INTERVAL")))
            Catch
                Return CInt(mSettings("PUSH_PROCESS_INTERVAL"))
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same integer fallback; a missing or non-numeric entry behaves as described for IntervalPull.
    ''' </summary>
    Public ReadOnly Property ThresholdLimitToArchive() As Integer
        Get
            Try
                Return CInt(AtlasConnectEncryption.Encryption.Decrypt(mSettings("THRESHOLD_LIMIT_TO_ARCHIVE")))
            Catch
                Return CInt(mSettings("THRESHOLD_LIMIT_TO_ARCHIVE"))
            End Try
        End Get
    End Property

    Public ReadOnly Property DebugMode() As Boolean
        Get
            Try
                Return CBool(AtlasConnectEncryption.Encryption.Decrypt(mSettings("DEBUG_MODE")))
            Catch
                Return CBool(mSettings("DEBUG_MODE"))
            End Try
        End Get
    End Property
    Public ReadOnly Property ExceptionsMode() As Boolean
        Get
            Try
                Return CBool(AtlasConnectEncryption.Encryption.Decrypt(mSettings("EXCEPTIONS_MODE")))
            Catch
                Return CBool(mSettings("EXCEPTIONS_MODE"))
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Reads the key TRANSLOG_MODE, not a key matching the property name, so the configuration
    ''' entry must use that key.
    ''' </summary>
    Public ReadOnly Property TransExcepMode() As Boolean
        Get
            Try
                Return CBool(AtlasConnectEncryption.Encryption.Decrypt(mSettings("TRANSLOG_MODE")))
            Catch
                Return CBool(mSettings("TRANSLOG_MODE"))
            End Try
        End Get
    End Property

    Public ReadOnly Property RemotePullFolder() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("REMOTE_PULL_FOLDER"))
            Catch
                Return mSettings("REMOTE_PULL_FOLDER")
            End Try
        End Get
    End Property
    Public ReadOnly Property RemotePushFolder() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("REMOTE_PUSH_FOLDER"))
            Catch
                Return mSettings("REMOTE_PUSH_FOLDER")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The property name and key differ: this reads PULL_MATCH_EXPR, and PushMatchPattern below
    ''' reads PUSH_MATCH_EXPR.
    ''' </summary>
    Public ReadOnly Property PullMatchPattern() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PULL_MATCH_EXPR"))
            Catch
                Return mSettings("PULL_MATCH_EXPR")
            End Try
        End Get
    End Property

    Public ReadOnly Property PushMatchPattern() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PUSH_MATCH_EXPR"))
            Catch
                Return mSettings("PUSH_MATCH_EXPR")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reads PUSH_FILE_EXPR; PullRenPattern likewise reads PULL_FILE_EXPR.
    ''' </summary>
    Public ReadOnly Property PushRenPattern() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PUSH_FILE_EXPR"))
            Catch
                Return mSettings("PUSH_FILE_EXPR")
            End Try
        End Get
    End Property

    Public ReadOnly Property ArchiveMode() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("ARCHIVE_MODE"))
            Catch
                Return mSettings("ARCHIVE_MODE")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The encryption-related settings from here on are returned as strings without conversion. Any
    ''' Boolean or level meaning is applied by the code that consumes them.
    ''' </summary>
    Public ReadOnly Property PushEncryptNone() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PUSH_ENCRYPTNONE"))
            Catch
                Return mSettings("PUSH_ENCRYPTNONE")
            End Try
        End Get
    End Property

    Public ReadOnly Property PushEncryptFile() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PUSH_ENCRYPTFILE"))
            Catch
                Return mSettings("PUSH_ENCRYPTFILE")
            End Try
        End Get
    End Property

    Public ReadOnly Property PushEncryptionLevel() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PUSH_ENCRYPTION_LEVEL"))
            Catch
                Return mSettings("PUSH_ENCRYPTION_LEVEL")
            End Try
        End Get
    End Property

    Public ReadOnly Property PushDecryptFile() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PUSH_DECRYPTFILE"))
            Catch
                Return mSettings("PUSH_DECRYPTFILE")
            End Try
        End Get
    End Property

    Public ReadOnly Property PullEncryptNone() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PULL_ENCRYPTNONE"))
            Catch
                Return mSettings("PULL_ENCRYPTNONE")
            End Try
        End Get
    End Property

    Public ReadOnly Property PullEncryptFile() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PULL_ENCRYPTFILE"))
            Catch
                Return mSettings("PULL_ENCRYPTFILE")
            End Try
        End Get
    End Property

    Public ReadOnly Property PullEncryptionLevel() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PULL_ENCRYPTION_LEVEL"))
            Catch
                Return mSettings("PULL_ENCRYPTION_LEVEL")
            End Try
        End Get
    End Property

    Public ReadOnly Property PullDecryptFile() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PULL_DECRYPTFILE"))
            Catch
                Return mSettings("PULL_DECRYPTFILE")
            End Try
        End Get
    End Property

    Public ReadOnly Property PullRenPattern() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("PULL_FILE_EXPR"))
            Catch
                Return mSettings("PULL_FILE_EXPR")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other getters, this reads appSettings rather than the constructor's section and
    ''' does not attempt decryption.
    ''' </summary>
    Public ReadOnly Property ActivateIheITI() As Boolean
        Get
            ' TryParse accepts only "true" or "false", case-insensitive with surrounding
            ' whitespace allowed. A missing key, "1" or "yes" fails and sets mActivateIheITI to
            ' False, overwriting any earlier result on every read.
            Boolean.TryParse(ConfigurationManager.AppSettings("Activate_IHE_ITI"), mActivateIheITI)
            Return mActivateIheITI
        End Get
    End Property

    ''' <summary>
    ''' Both hold-down values use the integer fallback. A missing or malformed entry throws from the
    ''' Catch rather than defaulting.
    ''' </summary>
    Public ReadOnly Property PushHoldDownLoop() As Integer
        Get
            Try
                Return CInt(AtlasConnectEncryption.Encryption.Decrypt(mSettings("PUSH_HOLD_DOWN_LOOP")))
            Catch
                Return CInt(mSettings("PUSH_HOLD_DOWN_LOOP"))
            End Try
        End Get
    End Property

    Public ReadOnly Property PullHoldDownLoop() As Integer
        Get
            Try
                Return CInt(AtlasConnectEncryption.Encryption.Decrypt(mSettings("PULL_HOLD_DOWN_LOOP")))
            Catch
                Return CInt(mSettings("PULL_HOLD_DOWN_LOOP"))

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same string fallback as the other section-backed text settings.
    ''' </summary>
    Public ReadOnly Property SiteID() As String
        Get
            Try
                Return AtlasConnectEncryption.Encryption.Decrypt(mSettings("SITE_ID"))
            Catch
                Return mSettings("SITE_ID")
            End Try
        End Get
    End Property

    ''' <summary>
    ''' This constructor is the only way to set mSettings, so it must complete before any
    ''' section-backed property is read.
    ''' </summary>
    Public Sub New(ByVal SectionName As String)
        ' GetSection returns Nothing for an absent section, and CType passes that through
        ' silently, so the failure appears only at the first property read. A section whose
        ' handler returns some other type makes CType throw InvalidCastException here instead.
        mSettings = CType(ConfigurationManager.GetSection(SectionName), Specialized.NameValueCollection)
        mSection = SectionName
    End Sub
End Class
