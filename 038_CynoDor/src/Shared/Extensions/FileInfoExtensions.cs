/*
 * Formats a byte count as text in binary units. The value is divided by 1024 while it exceeds
 * 1024, each step moving to the next unit name, and is then printed with at most two decimals. For
 * example, 1536 gives 1.5 KB, and exactly 1024 stays 1024 B.
 */
using System.IO;

namespace CynoDor.Shared.Extensions
{
    public static class FileInfoExtensions
    {
        public static string ToSizeText(this FileInfo fi)
        {
            var unit = new[] { "B", "KB", "MB", "GB", "TB" };

            int idx = 0;
            double size = fi.Length;
            while (size > 1024)
            {
                size = size / 1024;
                idx++;
            }
            var sizeInfo = string.Format("{0:#.##} {1}", size, unit[idx]);

            return sizeInfo;
        }

        public static string ToSizeText(this long fileSize)
        {
            var unit = new[] { "B", "KB", "MB", "GB", "TB" };

            int idx = 0;
            double size = fileSize;
            while (size > 1024)
            {
                size = size / 1024;
                idx++;
            }
            var sizeInfo = string.Format("{0:#.##} {1}", size, unit[idx]);

            return sizeInfo;
        }
    }
}
