namespace Ionic.Zlib
{
    /// <summary>
    ///   Describes the state of the current deflate block.
    /// </summary>
    internal enum BlockState
    {
        /// <summary> Signals that nothing has been done yet.  </summary>
        NeedMore,

        /// <summary> The current block of data has been compressed and output. </summary>
        BlockDone,

        /// <summary>
        ///   The current block of data has been compressed and flushed to the output buffer.
        /// </summary>
        FinishStarted,

        /// <summary> All work has been completed. </summary>
        FinishDone
    }

    /// <summary>
    ///   Defines the type of compression to use.
    /// </summary>
    internal enum DeflateFlavor
    {
        /// <summary>
        /// Positional 0 to 2, so default(DeflateFlavor) is Store.
        /// </summary>
        Store,
        Fast,
        Slow
    }
}


namespace Ionic.Zlib
{
    /// <summary>
    /// Describes how to flush the current deflate operation.
    /// The different FlushType values are useful when using a Deflate in a streaming application.
    /// </summary>
    public enum FlushType
    {
        /// <summary> No flush at all. </summary>
        None,

        /// <summary> Closes the current block without flushing it to the output. </summary>
        Partial,

        /// <summary>
        /// Use this during compression to specify that all pending output should be
        /// flushed to the output buffer and the output is aligned on a byte boundary, so that the
        /// decompressor can get all input data available so far.
        /// </summary>
        Sync,


        /// <summary>
        /// Use this during compression to specify that all output should be flushed, as with
        /// Sync, but also, the compression state is reset so that decompression can restart
        /// from this point.
        /// </summary>
        Full,

        /// <summary>Signals the end of the compression/decompression stream.</summary>
        Finish
    }

    /// <summary>
    /// The compression level to be used when compressing data.
    /// </summary>
    public enum CompressionLevel
    {
        /// <summary>
        /// Named levels alias numbered ones: None equals Level0, BestSpeed Level1, Default Level6,
        /// BestCompression Level9. Aliases are one value, so ToString on 6 may give either Default
        /// or Level6, and a switch cannot list both.
        /// </summary>
        None = 0,
        Level0 = 0,
        BestSpeed = 1,
        Level1 = 1,
        Level2 = 2,
        Level3 = 3,
        Level4 = 4,
        Level5 = 5,
        Default = 6,
        Level6 = 6,
        Level7 = 7,
        Level8 = 8,
        BestCompression = 9,
        Level9 = 9
    }

    /// <summary>
    /// The strategy to be used when compressing data.
    /// </summary>
    public enum CompressionStrategy
    {
        /// <summary>
        /// Explicit 0 to 2; Default is also the zero value.
        /// </summary>
        Default = 0,
        Filtered = 1,
        HuffmanOnly = 2
    }

    /// <summary>
    /// Constants used by the Zlib implementation.
    /// </summary>
    public static class ZlibConstants
    {
        /// <summary>
        /// The maximum number of window bits for the Deflate algorithm.
        /// </summary>
        public const int WindowBitsMax = 15;  // 32K LZ77 window

        /// <summary>
        /// The default number of window bits for the Deflate algorithm.
        /// </summary>
        public const int WindowBitsDefault = WindowBitsMax;

        /// <summary>
        /// indicates everything is A-OK
        /// </summary>
        public const int Z_OK = 0;

        /// <summary>
        /// Indicates that the last operation reached the end of the stream.
        /// </summary>
        public const int Z_STREAM_END = 1;

        /// <summary>
        /// The operation ended in need of a dictionary.
        /// </summary>
        public const int Z_NEED_DICT = 2;

        /// <summary>
        /// There was an error with the stream - not enough data, not open and readable, etc.
        /// </summary>
        public const int Z_STREAM_ERROR = -2;

        /// <summary>
        /// There was an error with the data - not enough data, bad data, etc.
        /// </summary>
        public const int Z_DATA_ERROR = -3;

        /// <summary>
        /// There was an error with the working buffer.
        /// </summary>
        public const int Z_BUF_ERROR = -5;

        /// <summary>
        /// The size of the working buffer used in the ZlibCodec class.  Defaults to 16k.
        /// </summary>
        public const int WorkingBufferSizeDefault = 16384;

        /// <summary>
        /// The minimum size of the working buffer used in the ZlibCodec class.  Currently it is 1024 bytes.
        /// </summary>
        public const int WorkingBufferSizeMin = 1024;
    }
}
