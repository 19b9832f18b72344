namespace NorteTor
{
    /// <summary>A file was pushed or pulled.</summary>
    public delegate void FileTransferEventHandler(string filePath);

    /// <summary>A chunk of a file was pushed or pulled: currentSize of totalSize bytes are done.</summary>
    public delegate void FileChunkTransferEventHandler(long currentSize, string fileName, long totalSize);

    /// <summary>A message for the user about the transfer.</summary>
    public delegate void WriteMessageEventHandler(string message);
}
