/*
 * Zips a directory's top-level files, or adds one file to an archive, by delegating to the shared
 * Zip tool. Empty arguments or missing paths make either method return without doing anything.
 */
using System.IO;
using System.Linq;

namespace CynoDor.MapBasicHelper
{
    public class Zip
    {

        public static void CreateFromDirectory(string directoryPath, string zipFileName)
        {
            if (string.IsNullOrEmpty(directoryPath)) return;
            if (string.IsNullOrEmpty(zipFileName)) return;
            if (!Directory.Exists(directoryPath)) return;
            string[] fileNames = Directory.GetFiles(directoryPath);
            // Files with a .zip extension are left out, so an archive written into the same folder
            // is not packed into itself. The comparison is case-sensitive.
            var names = fileNames.Where(f => Path.GetExtension(f) != ".zip").Select(f => new FileInfo(f));
            CynoDor.Shared.Tools.Zip.Create(names.ToList(), zipFileName, true);
        }

        public static void AddFile(string fileName, string zipFileName)
        {
            if (string.IsNullOrEmpty(fileName)) return;
            if (string.IsNullOrEmpty(zipFileName)) return;
            if (!File.Exists(fileName)) return;
            CynoDor.Shared.Tools.Zip.AddFile(zipFileName, fileName);
        }
    }
}
