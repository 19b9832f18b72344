namespace NorteTor.AtlasConnect {
    using System;
    using System.Web.Services;
    using System.Diagnostics;
    using System.Web.Services.Protocols;
    using System.Xml.Serialization;
    using System.ComponentModel;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.34209")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="FileTransferSoap", Namespace="http://tempuri.org/AtlasConnect/Service1")]
    public class FileTransfer : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback WriteFileOperationCompleted;
        
        private System.Threading.SendOrPostCallback WriteFileHashCheckOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetFileOperationCompleted;
        
        private System.Threading.SendOrPostCallback ArchiveFileOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetFileHashCheckOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetFileHashCheckWithoutArchiveOperationCompleted;
        
        private System.Threading.SendOrPostCallback OutboxDirectoryListingOperationCompleted;
        
        private System.Threading.SendOrPostCallback DirectoryListingOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetroleOperationCompleted;
        
        private System.Threading.SendOrPostCallback ParseUserFileOperationCompleted;
        
        private System.Threading.SendOrPostCallback ConfirmPushOperationCompleted;
        
        private System.Threading.SendOrPostCallback ConfirmPullOperationCompleted;
        
        private System.Threading.SendOrPostCallback WriteToEventLogOperationCompleted;
        
        private System.Threading.SendOrPostCallback WriteACClientComputerInfoOperationCompleted;
        
        private System.Threading.SendOrPostCallback getDriveCapacityOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetVersionOperationCompleted;
        
        private System.Threading.SendOrPostCallback AutoUpdateOperationCompleted;
        
        private bool useDefaultCredentialsSetExplicitly;
        
        public FileTransfer() {
            this.Url = global::NorteTor.Properties.Settings.Default.NorteTor_AtlasConnect_FileTransfer;
            if ((this.IsLocalFileSystemWebService(this.Url) == true)) {
                this.UseDefaultCredentials = true;
                this.useDefaultCredentialsSetExplicitly = false;
            }
            else {
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        public new string Url {
            get {
                return base.Url;
            }
            set {
                if ((((this.IsLocalFileSystemWebService(base.Url) == true) 
                            && (this.useDefaultCredentialsSetExplicitly == false)) 
                            && (this.IsLocalFileSystemWebService(value) == false))) {
                    base.UseDefaultCredentials = false;
                }
                base.Url = value;
            }
        }
        
        public new bool UseDefaultCredentials {
            get {
                return base.UseDefaultCredentials;
            }
            set {
                base.UseDefaultCredentials = value;
                this.useDefaultCredentialsSetExplicitly = true;
            }
        }
        
        public event WriteFileCompletedEventHandler WriteFileCompleted;
        
        public event WriteFileHashCheckCompletedEventHandler WriteFileHashCheckCompleted;
        
        public event GetFileCompletedEventHandler GetFileCompleted;
        
        public event ArchiveFileCompletedEventHandler ArchiveFileCompleted;
        
        public event GetFileHashCheckCompletedEventHandler GetFileHashCheckCompleted;
        
        public event GetFileHashCheckWithoutArchiveCompletedEventHandler GetFileHashCheckWithoutArchiveCompleted;
        
        public event OutboxDirectoryListingCompletedEventHandler OutboxDirectoryListingCompleted;
        
        public event DirectoryListingCompletedEventHandler DirectoryListingCompleted;
        
        public event GetroleCompletedEventHandler GetroleCompleted;
        
        public event ParseUserFileCompletedEventHandler ParseUserFileCompleted;
        
        public event ConfirmPushCompletedEventHandler ConfirmPushCompleted;
        
        public event ConfirmPullCompletedEventHandler ConfirmPullCompleted;
        
        public event WriteToEventLogCompletedEventHandler WriteToEventLogCompleted;
        
        public event WriteACClientComputerInfoCompletedEventHandler WriteACClientComputerInfoCompleted;
        
        public event getDriveCapacityCompletedEventHandler getDriveCapacityCompleted;
        
        public event GetVersionCompletedEventHandler GetVersionCompleted;
        
        public event AutoUpdateCompletedEventHandler AutoUpdateCompleted;
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/WriteFile", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void WriteFile(string FilePath, FileMode FileMode, [System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] byte[] array, long Offset, long Count, string UserName, string Password, long TransmissionInterval, string RemPushFldr, string ShuttleInstallID) {
            this.Invoke("WriteFile", new object[] {
                        FilePath,
                        FileMode,
                        array,
                        Offset,
                        Count,
                        UserName,
                        Password,
                        TransmissionInterval,
                        RemPushFldr,
                        ShuttleInstallID});
        }
        
        public void WriteFileAsync(string FilePath, FileMode FileMode, byte[] array, long Offset, long Count, string UserName, string Password, long TransmissionInterval, string RemPushFldr, string ShuttleInstallID) {
            this.WriteFileAsync(FilePath, FileMode, array, Offset, Count, UserName, Password, TransmissionInterval, RemPushFldr, ShuttleInstallID, null);
        }
        
        public void WriteFileAsync(string FilePath, FileMode FileMode, byte[] array, long Offset, long Count, string UserName, string Password, long TransmissionInterval, string RemPushFldr, string ShuttleInstallID, object userState) {
            if ((this.WriteFileOperationCompleted == null)) {
                this.WriteFileOperationCompleted = new System.Threading.SendOrPostCallback(this.OnWriteFileOperationCompleted);
            }
            this.InvokeAsync("WriteFile", new object[] {
                        FilePath,
                        FileMode,
                        array,
                        Offset,
                        Count,
                        UserName,
                        Password,
                        TransmissionInterval,
                        RemPushFldr,
                        ShuttleInstallID}, this.WriteFileOperationCompleted, userState);
        }
        
        private void OnWriteFileOperationCompleted(object arg) {
            if ((this.WriteFileCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.WriteFileCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/WriteFileHashCheck", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool WriteFileHashCheck(string FilePath, string Hash, int Count, bool Eos, string UserName, string Password, string RemPushFldr, string newFname, string ShuttleInstallId) {
            object[] results = this.Invoke("WriteFileHashCheck", new object[] {
                        FilePath,
                        Hash,
                        Count,
                        Eos,
                        UserName,
                        Password,
                        RemPushFldr,
                        newFname,
                        ShuttleInstallId});
            return ((bool)(results[0]));
        }
        
        public void WriteFileHashCheckAsync(string FilePath, string Hash, int Count, bool Eos, string UserName, string Password, string RemPushFldr, string newFname, string ShuttleInstallId) {
            this.WriteFileHashCheckAsync(FilePath, Hash, Count, Eos, UserName, Password, RemPushFldr, newFname, ShuttleInstallId, null);
        }
        
        public void WriteFileHashCheckAsync(string FilePath, string Hash, int Count, bool Eos, string UserName, string Password, string RemPushFldr, string newFname, string ShuttleInstallId, object userState) {
            if ((this.WriteFileHashCheckOperationCompleted == null)) {
                this.WriteFileHashCheckOperationCompleted = new System.Threading.SendOrPostCallback(this.OnWriteFileHashCheckOperationCompleted);
            }
            this.InvokeAsync("WriteFileHashCheck", new object[] {
                        FilePath,
                        Hash,
                        Count,
                        Eos,
                        UserName,
                        Password,
                        RemPushFldr,
                        newFname,
                        ShuttleInstallId}, this.WriteFileHashCheckOperationCompleted, userState);
        }
        
        private void OnWriteFileHashCheckOperationCompleted(object arg) {
            if ((this.WriteFileHashCheckCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.WriteFileHashCheckCompleted(this, new WriteFileHashCheckCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/GetFile", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool GetFile(string FileName, long ChunckSize, string UserName, string Password, long TransmissionInterval, [System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] ref byte[] array, ref long RemoteFileSize, string RemPullFldr, string ShuttleInstallID) {
            object[] results = this.Invoke("GetFile", new object[] {
                        FileName,
                        ChunckSize,
                        UserName,
                        Password,
                        TransmissionInterval,
                        array,
                        RemoteFileSize,
                        RemPullFldr,
                        ShuttleInstallID});
            array = ((byte[])(results[1]));
            RemoteFileSize = ((long)(results[2]));
            return ((bool)(results[0]));
        }
        
        public void GetFileAsync(string FileName, long ChunckSize, string UserName, string Password, long TransmissionInterval, byte[] array, long RemoteFileSize, string RemPullFldr, string ShuttleInstallID) {
            this.GetFileAsync(FileName, ChunckSize, UserName, Password, TransmissionInterval, array, RemoteFileSize, RemPullFldr, ShuttleInstallID, null);
        }
        
        public void GetFileAsync(string FileName, long ChunckSize, string UserName, string Password, long TransmissionInterval, byte[] array, long RemoteFileSize, string RemPullFldr, string ShuttleInstallID, object userState) {
            if ((this.GetFileOperationCompleted == null)) {
                this.GetFileOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetFileOperationCompleted);
            }
            this.InvokeAsync("GetFile", new object[] {
                        FileName,
                        ChunckSize,
                        UserName,
                        Password,
                        TransmissionInterval,
                        array,
                        RemoteFileSize,
                        RemPullFldr,
                        ShuttleInstallID}, this.GetFileOperationCompleted, userState);
        }
        
        private void OnGetFileOperationCompleted(object arg) {
            if ((this.GetFileCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetFileCompleted(this, new GetFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/ArchiveFile", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool ArchiveFile(string FileName, string UserName, string Password, string RemPullFldr, string ShuttleInstallID) {
            object[] results = this.Invoke("ArchiveFile", new object[] {
                        FileName,
                        UserName,
                        Password,
                        RemPullFldr,
                        ShuttleInstallID});
            return ((bool)(results[0]));
        }
        
        public void ArchiveFileAsync(string FileName, string UserName, string Password, string RemPullFldr, string ShuttleInstallID) {
            this.ArchiveFileAsync(FileName, UserName, Password, RemPullFldr, ShuttleInstallID, null);
        }
        
        public void ArchiveFileAsync(string FileName, string UserName, string Password, string RemPullFldr, string ShuttleInstallID, object userState) {
            if ((this.ArchiveFileOperationCompleted == null)) {
                this.ArchiveFileOperationCompleted = new System.Threading.SendOrPostCallback(this.OnArchiveFileOperationCompleted);
            }
            this.InvokeAsync("ArchiveFile", new object[] {
                        FileName,
                        UserName,
                        Password,
                        RemPullFldr,
                        ShuttleInstallID}, this.ArchiveFileOperationCompleted, userState);
        }
        
        private void OnArchiveFileOperationCompleted(object arg) {
            if ((this.ArchiveFileCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ArchiveFileCompleted(this, new ArchiveFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/GetFileHashCheck", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool GetFileHashCheck(string FileName, long ChunckSize, string UserName, string Password, long TransmissionInterval, string Hash, string RemPullFldr, string ShuttleInstallID, string ArchiveOption) {
            object[] results = this.Invoke("GetFileHashCheck", new object[] {
                        FileName,
                        ChunckSize,
                        UserName,
                        Password,
                        TransmissionInterval,
                        Hash,
                        RemPullFldr,
                        ShuttleInstallID,
                        ArchiveOption});
            return ((bool)(results[0]));
        }
        
        public void GetFileHashCheckAsync(string FileName, long ChunckSize, string UserName, string Password, long TransmissionInterval, string Hash, string RemPullFldr, string ShuttleInstallID, string ArchiveOption) {
            this.GetFileHashCheckAsync(FileName, ChunckSize, UserName, Password, TransmissionInterval, Hash, RemPullFldr, ShuttleInstallID, ArchiveOption, null);
        }
        
        public void GetFileHashCheckAsync(string FileName, long ChunckSize, string UserName, string Password, long TransmissionInterval, string Hash, string RemPullFldr, string ShuttleInstallID, string ArchiveOption, object userState) {
            if ((this.GetFileHashCheckOperationCompleted == null)) {
                this.GetFileHashCheckOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetFileHashCheckOperationCompleted);
            }
            this.InvokeAsync("GetFileHashCheck", new object[] {
                        FileName,
                        ChunckSize,
                        UserName,
                        Password,
                        TransmissionInterval,
                        Hash,
                        RemPullFldr,
                        ShuttleInstallID,
                        ArchiveOption}, this.GetFileHashCheckOperationCompleted, userState);
        }
        
        private void OnGetFileHashCheckOperationCompleted(object arg) {
            if ((this.GetFileHashCheckCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetFileHashCheckCompleted(this, new GetFileHashCheckCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/GetFileHashCheckWithoutArchive", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool GetFileHashCheckWithoutArchive(string FileName, long ChunckSize, string UserName, string Password, long TransmissionInterval, string Hash, string RemPullFldr, string ShuttleInstallID) {
            object[] results = this.Invoke("GetFileHashCheckWithoutArchive", new object[] {
                        FileName,
                        ChunckSize,
                        UserName,
                        Password,
                        TransmissionInterval,
                        Hash,
                        RemPullFldr,
                        ShuttleInstallID});
            return ((bool)(results[0]));
        }
        
        public void GetFileHashCheckWithoutArchiveAsync(string FileName, long ChunckSize, string UserName, string Password, long TransmissionInterval, string Hash, string RemPullFldr, string ShuttleInstallID) {
            this.GetFileHashCheckWithoutArchiveAsync(FileName, ChunckSize, UserName, Password, TransmissionInterval, Hash, RemPullFldr, ShuttleInstallID, null);
        }
        
        public void GetFileHashCheckWithoutArchiveAsync(string FileName, long ChunckSize, string UserName, string Password, long TransmissionInterval, string Hash, string RemPullFldr, string ShuttleInstallID, object userState) {
            if ((this.GetFileHashCheckWithoutArchiveOperationCompleted == null)) {
                this.GetFileHashCheckWithoutArchiveOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetFileHashCheckWithoutArchiveOperationCompleted);
            }
            this.InvokeAsync("GetFileHashCheckWithoutArchive", new object[] {
                        FileName,
                        ChunckSize,
                        UserName,
                        Password,
                        TransmissionInterval,
                        Hash,
                        RemPullFldr,
                        ShuttleInstallID}, this.GetFileHashCheckWithoutArchiveOperationCompleted, userState);
        }
        
        private void OnGetFileHashCheckWithoutArchiveOperationCompleted(object arg) {
            if ((this.GetFileHashCheckWithoutArchiveCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetFileHashCheckWithoutArchiveCompleted(this, new GetFileHashCheckWithoutArchiveCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/OutboxDirectoryListing", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Data.DataSet OutboxDirectoryListing(string UserName, string Password, string Directory, string FileExtension, string RemPullFldr, string ShuttleInstallID) {
            object[] results = this.Invoke("OutboxDirectoryListing", new object[] {
                        UserName,
                        Password,
                        Directory,
                        FileExtension,
                        RemPullFldr,
                        ShuttleInstallID});
            return ((System.Data.DataSet)(results[0]));
        }
        
        public void OutboxDirectoryListingAsync(string UserName, string Password, string Directory, string FileExtension, string RemPullFldr, string ShuttleInstallID) {
            this.OutboxDirectoryListingAsync(UserName, Password, Directory, FileExtension, RemPullFldr, ShuttleInstallID, null);
        }
        
        public void OutboxDirectoryListingAsync(string UserName, string Password, string Directory, string FileExtension, string RemPullFldr, string ShuttleInstallID, object userState) {
            if ((this.OutboxDirectoryListingOperationCompleted == null)) {
                this.OutboxDirectoryListingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnOutboxDirectoryListingOperationCompleted);
            }
            this.InvokeAsync("OutboxDirectoryListing", new object[] {
                        UserName,
                        Password,
                        Directory,
                        FileExtension,
                        RemPullFldr,
                        ShuttleInstallID}, this.OutboxDirectoryListingOperationCompleted, userState);
        }
        
        private void OnOutboxDirectoryListingOperationCompleted(object arg) {
            if ((this.OutboxDirectoryListingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.OutboxDirectoryListingCompleted(this, new OutboxDirectoryListingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/DirectoryListing", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string[] DirectoryListing(string UserName, string Password, string FileExtension, string RemPullFldr, ref bool IsPowerUser, string ShuttleInstallID) {
            object[] results = this.Invoke("DirectoryListing", new object[] {
                        UserName,
                        Password,
                        FileExtension,
                        RemPullFldr,
                        IsPowerUser,
                        ShuttleInstallID});
            IsPowerUser = ((bool)(results[1]));
            return ((string[])(results[0]));
        }
        
        public void DirectoryListingAsync(string UserName, string Password, string FileExtension, string RemPullFldr, bool IsPowerUser, string ShuttleInstallID) {
            this.DirectoryListingAsync(UserName, Password, FileExtension, RemPullFldr, IsPowerUser, ShuttleInstallID, null);
        }
        
        public void DirectoryListingAsync(string UserName, string Password, string FileExtension, string RemPullFldr, bool IsPowerUser, string ShuttleInstallID, object userState) {
            if ((this.DirectoryListingOperationCompleted == null)) {
                this.DirectoryListingOperationCompleted = new System.Threading.SendOrPostCallback(this.OnDirectoryListingOperationCompleted);
            }
            this.InvokeAsync("DirectoryListing", new object[] {
                        UserName,
                        Password,
                        FileExtension,
                        RemPullFldr,
                        IsPowerUser,
                        ShuttleInstallID}, this.DirectoryListingOperationCompleted, userState);
        }
        
        private void OnDirectoryListingOperationCompleted(object arg) {
            if ((this.DirectoryListingCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.DirectoryListingCompleted(this, new DirectoryListingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/Getrole", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool Getrole(string UserName, string Password, string ShuttleInstallID) {
            object[] results = this.Invoke("Getrole", new object[] {
                        UserName,
                        Password,
                        ShuttleInstallID});
            return ((bool)(results[0]));
        }
        
        public void GetroleAsync(string UserName, string Password, string ShuttleInstallID) {
            this.GetroleAsync(UserName, Password, ShuttleInstallID, null);
        }
        
        public void GetroleAsync(string UserName, string Password, string ShuttleInstallID, object userState) {
            if ((this.GetroleOperationCompleted == null)) {
                this.GetroleOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetroleOperationCompleted);
            }
            this.InvokeAsync("Getrole", new object[] {
                        UserName,
                        Password,
                        ShuttleInstallID}, this.GetroleOperationCompleted, userState);
        }
        
        private void OnGetroleOperationCompleted(object arg) {
            if ((this.GetroleCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetroleCompleted(this, new GetroleCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/ParseUserFile", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public System.Data.DataSet ParseUserFile(string UserName, string Password, string ShuttleInstallId) {
            object[] results = this.Invoke("ParseUserFile", new object[] {
                        UserName,
                        Password,
                        ShuttleInstallId});
            return ((System.Data.DataSet)(results[0]));
        }
        
        public void ParseUserFileAsync(string UserName, string Password, string ShuttleInstallId) {
            this.ParseUserFileAsync(UserName, Password, ShuttleInstallId, null);
        }
        
        public void ParseUserFileAsync(string UserName, string Password, string ShuttleInstallId, object userState) {
            if ((this.ParseUserFileOperationCompleted == null)) {
                this.ParseUserFileOperationCompleted = new System.Threading.SendOrPostCallback(this.OnParseUserFileOperationCompleted);
            }
            this.InvokeAsync("ParseUserFile", new object[] {
                        UserName,
                        Password,
                        ShuttleInstallId}, this.ParseUserFileOperationCompleted, userState);
        }
        
        private void OnParseUserFileOperationCompleted(object arg) {
            if ((this.ParseUserFileCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ParseUserFileCompleted(this, new ParseUserFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/ConfirmPush", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool ConfirmPush(string FilePath, string Hash, string UserName, string Password, string RemPushFldr, string newFname, string ShuttleInstallId) {
            object[] results = this.Invoke("ConfirmPush", new object[] {
                        FilePath,
                        Hash,
                        UserName,
                        Password,
                        RemPushFldr,
                        newFname,
                        ShuttleInstallId});
            return ((bool)(results[0]));
        }
        
        public void ConfirmPushAsync(string FilePath, string Hash, string UserName, string Password, string RemPushFldr, string newFname, string ShuttleInstallId) {
            this.ConfirmPushAsync(FilePath, Hash, UserName, Password, RemPushFldr, newFname, ShuttleInstallId, null);
        }
        
        public void ConfirmPushAsync(string FilePath, string Hash, string UserName, string Password, string RemPushFldr, string newFname, string ShuttleInstallId, object userState) {
            if ((this.ConfirmPushOperationCompleted == null)) {
                this.ConfirmPushOperationCompleted = new System.Threading.SendOrPostCallback(this.OnConfirmPushOperationCompleted);
            }
            this.InvokeAsync("ConfirmPush", new object[] {
                        FilePath,
                        Hash,
                        UserName,
                        Password,
                        RemPushFldr,
                        newFname,
                        ShuttleInstallId}, this.ConfirmPushOperationCompleted, userState);
        }
        
        private void OnConfirmPushOperationCompleted(object arg) {
            if ((this.ConfirmPushCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ConfirmPushCompleted(this, new ConfirmPushCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/ConfirmPull", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool ConfirmPull(string FilePath, string Hash, string UserName, string Password, string RemPullFldr, string ShuttleInstallId) {
            object[] results = this.Invoke("ConfirmPull", new object[] {
                        FilePath,
                        Hash,
                        UserName,
                        Password,
                        RemPullFldr,
                        ShuttleInstallId});
            return ((bool)(results[0]));
        }
        
        public void ConfirmPullAsync(string FilePath, string Hash, string UserName, string Password, string RemPullFldr, string ShuttleInstallId) {
            this.ConfirmPullAsync(FilePath, Hash, UserName, Password, RemPullFldr, ShuttleInstallId, null);
        }
        
        public void ConfirmPullAsync(string FilePath, string Hash, string UserName, string Password, string RemPullFldr, string ShuttleInstallId, object userState) {
            if ((this.ConfirmPullOperationCompleted == null)) {
                this.ConfirmPullOperationCompleted = new System.Threading.SendOrPostCallback(this.OnConfirmPullOperationCompleted);
            }
            this.InvokeAsync("ConfirmPull", new object[] {
                        FilePath,
                        Hash,
                        UserName,
                        Password,
                        RemPullFldr,
                        ShuttleInstallId}, this.ConfirmPullOperationCompleted, userState);
        }
        
        private void OnConfirmPullOperationCompleted(object arg) {
            if ((this.ConfirmPullCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ConfirmPullCompleted(this, new ConfirmPullCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/WriteToEventLog", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void WriteToEventLog(string UserName, string Password, string strSource, string strLogEntry, System.Diagnostics.EventLogEntryType eType, string ShuttleInstallId) {
            this.Invoke("WriteToEventLog", new object[] {
                        UserName,
                        Password,
                        strSource,
                        strLogEntry,
                        eType,
                        ShuttleInstallId});
        }
        
        public void WriteToEventLogAsync(string UserName, string Password, string strSource, string strLogEntry, System.Diagnostics.EventLogEntryType eType, string ShuttleInstallId) {
            this.WriteToEventLogAsync(UserName, Password, strSource, strLogEntry, eType, ShuttleInstallId, null);
        }
        
        public void WriteToEventLogAsync(string UserName, string Password, string strSource, string strLogEntry, System.Diagnostics.EventLogEntryType eType, string ShuttleInstallId, object userState) {
            if ((this.WriteToEventLogOperationCompleted == null)) {
                this.WriteToEventLogOperationCompleted = new System.Threading.SendOrPostCallback(this.OnWriteToEventLogOperationCompleted);
            }
            this.InvokeAsync("WriteToEventLog", new object[] {
                        UserName,
                        Password,
                        strSource,
                        strLogEntry,
                        eType,
                        ShuttleInstallId}, this.WriteToEventLogOperationCompleted, userState);
        }
        
        private void OnWriteToEventLogOperationCompleted(object arg) {
            if ((this.WriteToEventLogCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.WriteToEventLogCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/WriteACClientComputerInfo", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void WriteACClientComputerInfo(System.Data.DataSet systemInfo) {
            this.Invoke("WriteACClientComputerInfo", new object[] {
                        systemInfo});
        }
        
        public void WriteACClientComputerInfoAsync(System.Data.DataSet systemInfo) {
            this.WriteACClientComputerInfoAsync(systemInfo, null);
        }
        
        public void WriteACClientComputerInfoAsync(System.Data.DataSet systemInfo, object userState) {
            if ((this.WriteACClientComputerInfoOperationCompleted == null)) {
                this.WriteACClientComputerInfoOperationCompleted = new System.Threading.SendOrPostCallback(this.OnWriteACClientComputerInfoOperationCompleted);
            }
            this.InvokeAsync("WriteACClientComputerInfo", new object[] {
                        systemInfo}, this.WriteACClientComputerInfoOperationCompleted, userState);
        }
        
        private void OnWriteACClientComputerInfoOperationCompleted(object arg) {
            if ((this.WriteACClientComputerInfoCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.WriteACClientComputerInfoCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/getDriveCapacity", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public ulong getDriveCapacity(string UserName, string Password, string ShuttleInstallID) {
            object[] results = this.Invoke("getDriveCapacity", new object[] {
                        UserName,
                        Password,
                        ShuttleInstallID});
            return ((ulong)(results[0]));
        }
        
        public void getDriveCapacityAsync(string UserName, string Password, string ShuttleInstallID) {
            this.getDriveCapacityAsync(UserName, Password, ShuttleInstallID, null);
        }
        
        public void getDriveCapacityAsync(string UserName, string Password, string ShuttleInstallID, object userState) {
            if ((this.getDriveCapacityOperationCompleted == null)) {
                this.getDriveCapacityOperationCompleted = new System.Threading.SendOrPostCallback(this.OngetDriveCapacityOperationCompleted);
            }
            this.InvokeAsync("getDriveCapacity", new object[] {
                        UserName,
                        Password,
                        ShuttleInstallID}, this.getDriveCapacityOperationCompleted, userState);
        }
        
        private void OngetDriveCapacityOperationCompleted(object arg) {
            if ((this.getDriveCapacityCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.getDriveCapacityCompleted(this, new getDriveCapacityCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/GetVersion", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string GetVersion(string UserName, string Password, string ShuttleInstallID) {
            object[] results = this.Invoke("GetVersion", new object[] {
                        UserName,
                        Password,
                        ShuttleInstallID});
            return ((string)(results[0]));
        }
        
        public void GetVersionAsync(string UserName, string Password, string ShuttleInstallID) {
            this.GetVersionAsync(UserName, Password, ShuttleInstallID, null);
        }
        
        public void GetVersionAsync(string UserName, string Password, string ShuttleInstallID, object userState) {
            if ((this.GetVersionOperationCompleted == null)) {
                this.GetVersionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetVersionOperationCompleted);
            }
            this.InvokeAsync("GetVersion", new object[] {
                        UserName,
                        Password,
                        ShuttleInstallID}, this.GetVersionOperationCompleted, userState);
        }
        
        private void OnGetVersionOperationCompleted(object arg) {
            if ((this.GetVersionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetVersionCompleted(this, new GetVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AtlasConnect/Service1/AutoUpdate", RequestNamespace="http://tempuri.org/AtlasConnect/Service1", ResponseNamespace="http://tempuri.org/AtlasConnect/Service1", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public bool AutoUpdate(string ClientAssemblyVersion, [System.Xml.Serialization.XmlElementAttribute(DataType="base64Binary")] ref byte[] array) {
            object[] results = this.Invoke("AutoUpdate", new object[] {
                        ClientAssemblyVersion,
                        array});
            array = ((byte[])(results[1]));
            return ((bool)(results[0]));
        }
        
        public void AutoUpdateAsync(string ClientAssemblyVersion, byte[] array) {
            this.AutoUpdateAsync(ClientAssemblyVersion, array, null);
        }
        
        public void AutoUpdateAsync(string ClientAssemblyVersion, byte[] array, object userState) {
            if ((this.AutoUpdateOperationCompleted == null)) {
                this.AutoUpdateOperationCompleted = new System.Threading.SendOrPostCallback(this.OnAutoUpdateOperationCompleted);
            }
            this.InvokeAsync("AutoUpdate", new object[] {
                        ClientAssemblyVersion,
                        array}, this.AutoUpdateOperationCompleted, userState);
        }
        
        private void OnAutoUpdateOperationCompleted(object arg) {
            if ((this.AutoUpdateCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.AutoUpdateCompleted(this, new AutoUpdateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        public new void CancelAsync(object userState) {
            base.CancelAsync(userState);
        }
        
        private bool IsLocalFileSystemWebService(string url) {
            if (((url == null) 
                        || (url == string.Empty))) {
                return false;
            }
            System.Uri wsUri = new System.Uri(url);
            if (((wsUri.Port >= 1024) 
                        && (string.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) == 0))) {
                return true;
            }
            return false;
        }
    }
}
