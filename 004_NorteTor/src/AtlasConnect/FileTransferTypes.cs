// Support types of the FileTransfer SOAP proxy (AtlasConnect/FileTransfer.cs): the FileMode of
// the service's schema and the asynchronous calls' completion delegates and event arguments.
namespace NorteTor.AtlasConnect {
    using System.ComponentModel;

    /// <summary>
    /// This is the service schema's own FileMode, a separate type from System.IO.FileMode even
    /// though the member names match. XmlSerializer writes enum members by name, so renaming or
    /// removing one changes what goes over the wire, while reordering the members does not.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/AtlasConnect/Service1")]
    public enum FileMode {
        CreateNew,
        Create,
        Open,
        OpenOrCreate,
        Truncate,
        Append,
    }

    /// <summary>
    /// The WriteFile, WriteToEventLog and WriteACClientComputerInfo completions take plain
    /// AsyncCompletedEventArgs, which has no results array, so a handler can read only Error,
    /// Cancelled and UserState.
    /// </summary>
    public delegate void WriteFileCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

    public delegate void WriteToEventLogCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

    public delegate void WriteACClientComputerInfoCompletedEventHandler(object sender, AsyncCompletedEventArgs e);

    public delegate void WriteFileHashCheckCompletedEventHandler(object sender, WriteFileHashCheckCompletedEventArgs e);

    /// <summary>
    /// Every event args class below follows one pattern. The constructor keeps the results array,
    /// and each property reads one slot of it by position. Before reading, the property calls
    /// RaiseExceptionIfNecessary, which throws a TargetInvocationException wrapping Error when the
    /// call failed, or an InvalidOperationException when it was cancelled.
    /// </summary>
    public class WriteFileHashCheckCompletedEventArgs : AsyncCompletedEventArgs {
        /// <summary>
        /// These are the call's values in a fixed order; slot 0 is read as Result.
        /// </summary>
        private object[] results;

        /// <summary>
        /// The constructor is internal, so only code in this assembly builds these arguments. The
        /// array is stored by reference, not copied, and its length is never checked, so a short
        /// array makes a getter throw IndexOutOfRangeException.
        /// </summary>
        internal WriteFileHashCheckCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        public bool Result {
            get {
                // Reading Result after a failed or cancelled call throws instead of returning
                // false, so a handler that must not throw has to check Error and Cancelled first.
                this.RaiseExceptionIfNecessary();
                // The unboxing cast throws InvalidCastException if slot 0 is not a boxed bool, and
                // NullReferenceException if it is null.
                return ((bool)(this.results[0]));
            }
        }
    }

    public delegate void GetFileCompletedEventHandler(object sender, GetFileCompletedEventArgs e);

    /// <summary>
    /// GetFile gives three values: slot 0 is the bool Result, slot 1 the bytes exposed as array,
    /// and slot 2 RemoteFileSize. Each getter checks for failure again before it reads its slot.
    /// </summary>
    public class GetFileCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal GetFileCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }

        /// <summary>
        /// The property name array is lowercase as declared, and handlers read it as e.array, so
        /// renaming it breaks them. A null slot 1 comes back as null, because a reference cast does
        /// not throw on null.
        /// </summary>
        public byte[] array {
            get {
                this.RaiseExceptionIfNecessary();
                return ((byte[])(this.results[1]));
            }
        }

        /// <summary>
        /// Unboxing to long needs slot 2 to hold exactly a boxed long. A boxed int there would
        /// throw InvalidCastException, not widen.
        /// </summary>
        public long RemoteFileSize {
            get {
                this.RaiseExceptionIfNecessary();
                return ((long)(this.results[2]));
            }
        }
    }

    public delegate void ArchiveFileCompletedEventHandler(object sender, ArchiveFileCompletedEventArgs e);

    public class ArchiveFileCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal ArchiveFileCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }

    public delegate void GetFileHashCheckCompletedEventHandler(object sender, GetFileHashCheckCompletedEventArgs e);

    /// <summary>
    /// GetFileHashCheck and GetFileHashCheckWithoutArchive hold the same single bool slot; the only
    /// difference is which completion carries them.
    /// </summary>
    public class GetFileHashCheckCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal GetFileHashCheckCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }

    public delegate void GetFileHashCheckWithoutArchiveCompletedEventHandler(object sender, GetFileHashCheckWithoutArchiveCompletedEventArgs e);

    public class GetFileHashCheckWithoutArchiveCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal GetFileHashCheckWithoutArchiveCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }

    public delegate void OutboxDirectoryListingCompletedEventHandler(object sender, OutboxDirectoryListingCompletedEventArgs e);

    /// <summary>
    /// Result here is a DataSet. A null slot 0 gives null instead of throwing, unlike the bool
    /// results above.
    /// </summary>
    public class OutboxDirectoryListingCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal OutboxDirectoryListingCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        public System.Data.DataSet Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((System.Data.DataSet)(this.results[0]));
            }
        }
    }

    public delegate void DirectoryListingCompletedEventHandler(object sender, DirectoryListingCompletedEventArgs e);

    /// <summary>
    /// This class has two slots: slot 0 is the listing as a string array, and slot 1 is read as
    /// IsPowerUser.
    /// </summary>
    public class DirectoryListingCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal DirectoryListingCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        public string[] Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((string[])(this.results[0]));
            }
        }

        public bool IsPowerUser {
            get {
                this.RaiseExceptionIfNecessary();
                return ((bool)(this.results[1]));
            }
        }
    }

    public delegate void GetroleCompletedEventHandler(object sender, GetroleCompletedEventArgs e);

    public class GetroleCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal GetroleCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }

    public delegate void ParseUserFileCompletedEventHandler(object sender, ParseUserFileCompletedEventArgs e);

    public class ParseUserFileCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal ParseUserFileCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <summary>
        /// As with OutboxDirectoryListing, a null DataSet passes through the cast unchanged.
        /// </summary>
        public System.Data.DataSet Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((System.Data.DataSet)(this.results[0]));
            }
        }
    }

    public delegate void ConfirmPushCompletedEventHandler(object sender, ConfirmPushCompletedEventArgs e);

    public class ConfirmPushCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal ConfirmPushCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }

    public delegate void ConfirmPullCompletedEventHandler(object sender, ConfirmPullCompletedEventArgs e);

    public class ConfirmPullCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal ConfirmPullCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }
    }

    public delegate void getDriveCapacityCompletedEventHandler(object sender, getDriveCapacityCompletedEventArgs e);

    /// <summary>
    /// Slot 0 must hold a boxed ulong. A boxed long or int would fail this unboxing cast even when
    /// its value is positive.
    /// </summary>
    public class getDriveCapacityCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal getDriveCapacityCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        public ulong Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((ulong)(this.results[0]));
            }
        }
    }

    public delegate void GetVersionCompletedEventHandler(object sender, GetVersionCompletedEventArgs e);

    public class GetVersionCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal GetVersionCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        /// <summary>
        /// The string result may be null, and the cast passes null through without throwing.
        /// </summary>
        public string Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((string)(this.results[0]));
            }
        }
    }

    public delegate void AutoUpdateCompletedEventHandler(object sender, AutoUpdateCompletedEventArgs e);

    /// <summary>
    /// This has the same layout as GetFile without the size: slot 0 is the bool Result and slot 1
    /// the bytes in array.
    /// </summary>
    public class AutoUpdateCompletedEventArgs : AsyncCompletedEventArgs {
        private object[] results;

        internal AutoUpdateCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) {
            this.results = results;
        }

        public bool Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((bool)(this.results[0]));
            }
        }

        public byte[] array {
            get {
                this.RaiseExceptionIfNecessary();
                return ((byte[])(this.results[1]));
            }
        }
    }
}
