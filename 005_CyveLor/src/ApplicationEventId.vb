''' <summary>
''' Event ids of the trace entries Utils writes while compressing, decompressing and moving files.
''' </summary>
Public Enum ApplicationEventId
    ''' <summary>
    ''' The ids come in three blocks: compression from 15050001, decompression from 15050101, and
    ''' file delete and move from 15050201. Each block counts up by one.
    ''' </summary>
    ServiceCompressBegin = 15050001
    ServiceCompressNotRequired = 15050002
    ServiceCompressToFileBegin = 15050003
    ServiceCompressFilesSelected = 15050004
    ServiceCompressSingleFile = 15050005
    ServiceCompressSingleZeroKbFile = 15050006
    ServiceCompressSingleFileAdded = 15050007
    ServiceCompressSingleZeroKbFileMoved = 15050008
    ServiceCompressClientStop = 15050009
    ServiceCompressFileSaved = 15050010
    ServiceCompressZipExtension = 15050011
    ServiceCompressFileDeleted = 15050012
    ServiceCompressFileDeleteFailed = 15050013
    ServiceCompressToFileEnd = 15050014
    ServiceCompressQueuedFileRenamed = 15050015
    ServiceCompressTmpFileCleanUp = 15050016
    ''' <summary>
    ''' Decompression ids restart at the next hundred and do not follow on from the last compression
    ''' id.
    ''' </summary>
    ServiceDecompressBegin = 15050101
    ServiceDecompressDirectoryCreate = 15050102
    ServiceDecompressToTempDirectory = 15050103
    ServiceDecompressTempDirectoryDelete = 15050104
    ServiceDecompressDeleteJunkFiles = 15050105
    ServiceDecompressDeletedJunkFiles = 15050106
    ServiceDecompressEnd = 15050107
    ''' <summary>
    ''' The FromTemp ids carry on the same decompression numbering without a gap.
    ''' </summary>
    ServiceDecompressFileValidationFailed = 15050108
    ServiceDecompressTempFileBegin = 15050109
    ServiceDecompressTempFileEnd = 15050110
    ServiceDecompressFromTempBegin = 15050111
    ServiceDecompressFromTempExtract = 15050112
    ServiceDecompressFromTempDeleteZip = 15050113
    ServiceDecompressFromTempToMainDirectory = 15050114
    ServiceDecompressFromTempDeleteExistingZip = 15050115
    ServiceDecompressFromTempZipToMainDirectory = 15050116
    ServiceDecompressFromTempDeleteTemp = 15050117
    ServiceDecompressFromTempEnd = 15050118
    ''' <summary>
    ''' Delete and move ids begin the third block. Every value is written out, so reordering members
    ''' never changes the id that is traced.
    ''' </summary>
    DeleteFileExists = 15050201
    MoveFileToFolderCreated = 15050202
    FileNotMoved = 15050203
End Enum
