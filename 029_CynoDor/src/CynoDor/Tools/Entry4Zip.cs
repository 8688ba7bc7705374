/*
 * Pairs a source name with a target name for zipping or extracting. An abstract entry holds the
 * two names, and two subclasses mark an entry as a file or a directory. A dictionary keyed by
 * source name collects the entries. Zip2 tests the subclass to choose between file and folder
 * handling, and when extracting it looks entries up by key and writes to TargetName.
 */
using System.Collections.Generic;

namespace CynoDor.Tools
{
    public abstract class Entry4Zip
    {
        private string _SourceName;

        private string _TargetName;

        public Entry4Zip(string sourceName, string targetName)
        {
            this.SourceName = sourceName;
            this.TargetName = targetName;
        }

        public string SourceName
        {
            get
            {
                return _SourceName;
            }
            set
            {
                _SourceName = value;
            }
        }

        public string TargetName
        {
            get
            {
                return _TargetName;
            }
            set
            {
                _TargetName = value;
            }
        }
    }

    public class File4Zip : Entry4Zip
    {
        public File4Zip(string sourceName, string targetName)
            : base(sourceName, targetName)
        {
        }
    }

    public class Directory4Zip : Entry4Zip
    {
        public Directory4Zip(string sourceName, string targetName)
            : base(sourceName, targetName)
        {
        }
    }

    /// <summary>
    /// Keys are source names compared by the default ordinal, case-sensitive comparer. Adding the
    /// same source twice makes Dictionary.Add throw ArgumentException.
    /// </summary>
    public class Entry4ZipCollection : Dictionary<string, Entry4Zip>
    {
        public Entry4ZipCollection()
        {
        }

        public void AddFile(string sourceName, string targetName)
        {
            base.Add(sourceName, new File4Zip(sourceName, targetName));
        }

        /// <summary>
        /// Passes an empty target name, which Zip2 hands to DotNetZip as the folder inside the
        /// archive.
        /// </summary>
        public void AddFile(string name)
        {
            base.Add(name, new File4Zip(name, ""));
        }

        public void AddDirectory(string sourceName, string targetName)
        {
            base.Add(sourceName, new Directory4Zip(sourceName, targetName));
        }

        /// <summary>
        /// Unlike the one-name AddFile, this reuses the name as the target as well.
        /// </summary>
        public void AddDirectory(string name)
        {
            base.Add(name, new Directory4Zip(name, name));
        }
    }
}
