/*
 * Formats a byte count in whole units from B to TB.
 */
using System.IO;

namespace CynoDor.Shared.Extensions
{
	public static class FileInfoExtensions
	{
		public static string ToSizeText(this FileInfo fi)
		{
			string[] fileSizeUnit = { "B", "KB", "MB", "GB", "TB" };
			int i = 0;

			long fileSize = fi.Length;
			// Divides by 1024 with integer truncation only while the value is above 1024, so 1024
			// stays "1024 B" and 1536 gives "1 KB".
			while (fileSize > 1024)
			{
				fileSize /= 1024;
				i += 1;
			}

			return string.Format("{0} {1}", fileSize, fileSizeUnit[i]);
		}

		public static string ToSizeText(this long size)
		{
			string[] fileSizeUnit = { "B", "KB", "MB", "GB", "TB" };
			int i = 0;

			while (size > 1024)
			{
				size /= 1024;
				i += 1;
			}

			return string.Format("{0} {1}", size, fileSizeUnit[i]);
		}
	}
}
