using System;
using System.ComponentModel;
using System.IO;

namespace Ionic
{
    /// <summary>
    /// Each member carries its operator symbol in a Description attribute; reading it takes
    /// reflection over the enum field, and renaming a member leaves the symbol unchanged.
    /// </summary>
    internal enum ComparisonOperator
    {
        [Description(">")] GreaterThan,
        [Description(">=")] GreaterThanOrEqualTo,
        [Description("<")] LesserThan,
        [Description("<=")] LesserThanOrEqualTo,
        [Description("=")] EqualTo,
        [Description("!=")] NotEqualTo,
    }

    /// <summary>
    /// NONE is 0, so an unset conjunction is NONE.
    /// </summary>
    internal enum LogicalConjunction
    {
        NONE,
        AND,
        OR,
        XOR,
    }

    /// <summary>
    /// Positional 0 to 2; default(WhichTime) is atime.
    /// </summary>
    internal enum WhichTime
    {
        atime,
        mtime,
        ctime,
    }
}

namespace Ionic.Zip
{
    /// <summary>
    /// AddOnly is 0 and the default; AddOrUpdate follows as 1.
    /// </summary>
    internal enum AddOrUpdateAction
    {
        AddOnly = 0,
        AddOrUpdate
    }

    /// <summary>
    /// Encrypt is 0 and therefore the default.
    /// </summary>
    internal enum CryptoMode
    {
        Encrypt,
        Decrypt
    }

    /// <summary>
    /// An enum that provides the various encryption algorithms supported by this library.
    /// </summary>
    public enum EncryptionAlgorithm
    {
        /// <summary>
        /// No encryption at all.
        /// </summary>
        None = 0,

        /// <summary>
        /// Traditional or Classic pkzip encryption.
        /// </summary>
        PkzipWeak,

        /// <summary>
        /// WinZip's AES encryption, 128 bit.
        /// </summary>
        WinZipAes128,

        /// <summary>
        /// WinZip's AES encryption, 256 bit.
        /// </summary>
        WinZipAes256,

        /// <summary>
        /// An encryption algorithm that is not supported.
        /// </summary>
        Unsupported
    }

    /// <summary>
    /// Delegate in which the application writes the content for the named entry.
    /// </summary>
    public delegate void WriteDelegate(string entryName, Stream stream);

    /// <summary>
    /// A delegate that opens the source stream for the named entry.
    /// </summary>
    public delegate Stream OpenDelegate(string entryName);

    /// <summary>
    /// Delegate called to indicate that the input stream for the named entry is no longer needed.
    /// </summary>
    public delegate void CloseDelegate(string entryName, Stream stream);

    /// <summary>
    ///     A delegate that allows the application to decide the compression level
    ///     for a given file when saving a zip archive.
    /// </summary>
    public delegate Ionic.Zlib.CompressionLevel SetCompressionCallback
        (string localFileName, string fileNameInArchive);

    /// <summary>
    ///   An enum that specifies the flavor of a self-extracting archive.
    /// </summary>
    public enum SelfExtractorFlavor
    {
        /// <summary>
        /// ConsoleApplication is 0 and the default; WinFormsApplication is 1.
        /// </summary>
        ConsoleApplication = 0,
        WinFormsApplication
    }

    /// <summary>
    ///   An enum that specifies the source of the ZipEntry.
    /// </summary>
    public enum ZipEntrySource
    {
        /// <summary> indicates that the source for the entry is unknown, not yet determined. </summary>
        None = 0,

        /// <summary> The entry content will be read from a filesystem file.</summary>
        FileSystem,

        /// <summary> The content for the entry has already been read, and it is available
        /// in a stream. </summary>
        Stream,

        /// <summary> The content for the entry exists already in another zip file, and is being
        /// read from there. </summary>
        ZipFile,

        /// <summary> The content for the entry will be or has been provided by the WriteDelegate. </summary>
        WriteDelegate,

        /// <summary> The content for the entry will be or has been provided by an OpenDelegate. </summary>
        JitStream,

        /// <summary> The content will be or has been supplied via a ZipOutputStream. </summary>
        ZipOutputStream
    }

    /// <summary>
    ///   The timestamp formats stored for a zip entry.
    /// </summary>
    [Flags]
    public enum ZipEntryTimestamp
    {
        /// <summary>
        /// Flags: each member is its own bit, so values combine, e.g. DOS | Unix is 5 and Windows |
        /// InfoZip1 is 10. HasFlag(None) is true for any value, so test for None with ==.
        /// </summary>
        None = 0,
        DOS = 1,
        Windows = 2,
        Unix = 4,
        InfoZip1 = 8
    }

    /// <summary>
    /// An enum that specifies the compression method to use.
    /// </summary>
    public enum CompressionMethod : int
    {
        /// <summary>
        /// No compression will be used.
        /// </summary>
        None = 0,

        /// <summary>
        /// DEFLATE compression, the "normal" compression used in zip archives.
        /// </summary>
        Deflate = 0x08,

        /// <summary>
        /// BZip2 compression.
        /// </summary>
        BZip2 = 0x0C,
    }

    /// <summary>
    ///   Options to handle zip entries whose filenames would conflict with
    ///   that of a file already existing, when extracting a zip archive.
    /// </summary>
    public enum ExtractExistingFileAction
    {
        /// <summary>
        /// Throw an exception when extraction would overwrite an existing file.
        /// </summary>
        Throw,

        /// <summary> When extraction would overwrite an existing file, overwrite it
        /// silently.
        /// </summary>
        OverwriteSilently,

        /// <summary> When extraction would overwrite an existing file, don't overwrite
        /// it.  Silently continue.
        /// </summary>
        DoNotOverwrite,

        /// <summary>
        /// When extraction would overwrite an existing file, invoke the
        /// <c>ExtractProgress</c> event.
        /// </summary>
        InvokeExtractProgressEvent,
    }

    /// <summary>
    ///   An enum that indicates whether to use ZIP64 extensions when saving a zip archive.
    /// </summary>
    public enum Zip64Option
    {
        /// <summary>
        ///    The default behavior, same as Never.
        /// </summary>
        Default = 0,

        /// <summary>
        ///    Indicates that zip64 extensions will never be used.
        /// </summary>
        Never = 0,

        /// <summary>
        ///   Indicates that zip64 extensions will be used as necessary.
        /// </summary>
        AsNecessary = 1,

        /// <summary>
        ///   Indicates that zip64 extensions will always be used, even if not needed.
        /// </summary>
        Always
    }

    /// <summary>
    ///   An enum that indicates whether to use an optional zip feature.
    /// </summary>
    public enum ZipOption
    {
        /// <summary>
        /// Default and Never share 0 and cannot be told apart at runtime; Always takes 2 by
        /// following AsNecessary.
        /// </summary>
        Default = 0,
        Never = 0,
        AsNecessary = 1,
        Always
    }

    /// <summary>
    ///   An enum providing the options when an error occurs during opening or reading of a file or directory
    ///   that is being saved into a zip file.
    /// </summary>
    public enum ZipErrorAction
    {
        /// <summary> Throw an exception when an error is encountered during an open or read. </summary>
        Throw,

        /// <summary>
        ///    When an error is encountered during an open or read, skip the file or directory causing
        ///    the error, and continue working with others.
        /// </summary>
        Skip,

        /// <summary>
        ///    When an error is encountered during an open or read, attempt to Retry the operation.  This
        ///    is useful when the error may have been transient in nature.
        /// </summary>
        Retry,

        /// <summary>
        ///    When an error is encountered during an open or read, invoke the ZipError event, and allow the application
        ///    and user to determine the action on a case-by-case basis.
        /// </summary>
        InvokeErrorEvent,
    }
}
