using System;
using System.Collections.Generic;
using System.IO;
using BellaLin.Framework.Net5.Extensions;
using NLog;

namespace BellaLin.Framework.Net5.IO
{
	/// <summary>
	/// Provides extension methods that support common filesystem operations.
	/// </summary>
	public static class FileExtensions
	{
		/// <summary>
		/// Ensures the file's directory exists, creating it when necessary.
		/// </summary>
		/// <param name="fileName">The fully qualified file path.</param>
		/// <returns>The existing base directory.</returns>
		public static string EnsureBaseDirectory(this string fileName) =>
			EnsureBaseDirectory(new FileInfo(fileName));

		/// <summary>
		/// Ensures the file's directory exists, creating it when necessary.
		/// </summary>
		/// <param name="file">The file metadata.</param>
		/// <returns>The existing base directory.</returns>
		public static string EnsureBaseDirectory(this FileInfo file)
		{
			// A FileInfo for a bare file name resolves against the current directory, so Directory
			// is that folder; a root path gives a null Directory and throws here.
			var dir = file.Directory;
			// DirectoryInfo.Create does nothing when the folder already exists, so repeated calls
			// are fine.
			dir.Create();
			return dir.FullName;
		}

		/// <summary>
		/// Ensures a directory exists, creating it when necessary.
		/// </summary>
		/// <param name="directoryPath">The directory path.</param>
		public static void EnsureDirectory(this string directoryPath) =>
			EnsureDirectory(new DirectoryInfo(directoryPath));

		/// <summary>
		/// Ensures a directory exists, creating it when necessary.
		/// </summary>
		/// <param name="directory">The directory metadata.</param>
		public static void EnsureDirectory(this DirectoryInfo directory) =>
			directory.Create();

		/// <summary>
		/// Deletes all files and sub-directories below the target directory.
		/// </summary>
		/// <param name="directoryPath">The directory path.</param>
		public static void Clear(this string directoryPath) =>
			Clear(new DirectoryInfo(directoryPath));

		/// <summary>
		/// Deletes all files and sub-directories below the target directory.
		/// </summary>
		/// <param name="directory">The directory metadata.</param>
		public static void Clear(this DirectoryInfo directory)
		{
			// Files go first, then each sub-directory is removed recursively; the target directory
			// itself is kept.
			foreach (var file in directory.GetFiles()) file.Delete();
			foreach (var dir in directory.GetDirectories()) dir.Delete(true);
		}

		/// <summary>
		/// Tries to delete the supplied file or directory.
		/// </summary>
		/// <remarks>
		/// Returns <c>true</c> when the specified path does not exist.
		/// </remarks>
		/// <param name="path">The path to delete.</param>
		/// <param name="recursive">
		/// Indicates whether a directory delete is recursive.
		/// </param>
		/// <returns>Whether the path was deleted successfully.</returns>
		public static bool TryDelete(this string path, bool recursive = false)
		{
			try
			{
				// A null or empty path counts as already deleted.
				if (path.IsNullOrEmpty()) return true;

				// Only a trailing backslash marks a directory; any other path is treated as a
				// file, so a directory path without it reaches File.Delete and fails.
				if (path.EndsWith("\\"))
				{
					// A missing directory is skipped and still reports success, matching
					// File.Delete, which does not throw for a missing file.
					if (Directory.Exists(path))
						Directory.Delete(path, recursive);
				}
				else File.Delete(path);

				return true;
			}
			catch (Exception e)
			{
				// Failures are logged at Info level and swallowed; callers only see the false
				// result.
				Logger.Info(
					"The path '{0}' could not be deleted. Errormessage: {1}",
					path, e.Message);
				return false;
			}
		}

		/// <summary>
		/// Deletes the given <see cref="FileInfo"/> avoiding expceptions.
		/// </summary>
		/// <param name="info">The info of the file to delete.</param>
		/// <returns>Indicates whether the file got deleted</returns>
		public static bool TryDelete(this FileInfo info)
		{
			try
			{
				// File.Delete does not throw for a missing file, so a missing file returns true.
				File.Delete(info.FullName);
				return true;
			}
			catch (Exception)
			{
				return false;
			}
		}

		/// <summary>
		/// Gets the path of the parent of the file/directory at the given path.
		/// </summary>
		/// <param name="path">The file or directory path.</param>
		/// <returns>The parent path.</returns>
		public static string ParentDirectory(this string path)
		{
			// Whitespace-only input returns an empty string instead of letting FileInfo throw.
			if (path.IsNullOrWhiteSpace()) return string.Empty;

			var info = new FileInfo(path);
			// Null for a root path such as "C:\".
			return info.DirectoryName;
		}

		/// <summary>
		/// Determines whether a path is in a parent path.
		/// </summary>
		/// <param name="fullPath">The target path.</param>
		/// <param name="parentPath">The parent path.</param>
		/// <returns>Whether the target is within the parent.</returns>
		public static bool IsInPath(this string fullPath, string parentPath) =>
			fullPath.StartsWith(parentPath, StringComparison.Ordinal) &&
			(fullPath.Length == parentPath.Length ||
			 parentPath.EndsWith(Path.DirectorySeparatorChar) ||
			 parentPath.EndsWith(Path.AltDirectorySeparatorChar) ||
			 fullPath[parentPath.Length] == Path.DirectorySeparatorChar ||
			 fullPath[parentPath.Length] == Path.AltDirectorySeparatorChar);

		/// <summary>
		/// Attempts to find a related file with a different extension.
		/// </summary>
		/// <param name="file">The file.</param>
		/// <param name="extension">The new extension.</param>
		/// <returns>The existing file, otherwise <see langword="null"/>.</returns>
		public static FileInfo GetTwinWithExtension(
			this FileInfo file, string extension)
		{
			var newFilePath = ReplaceExtension(file.FullName, extension);
			return File.Exists(newFilePath) ? new FileInfo(newFilePath) : null;
		}

		/// <summary>
		/// Replaces the path's extension.
		/// </summary>
		/// <param name="path">The path to modify.</param>
		/// <param name="extension">The new extension.</param>
		/// <returns>The updated path.</returns>
		public static string ReplaceExtension(
			this string path, string extension)
		{
			// ParentDirectory makes the result absolute, resolving relative input against the
			// current directory.
			var parent = ParentDirectory(path);
			var fileWithoutExtension = Path.GetFileNameWithoutExtension(path);
			// The extension gets a dot only when missing, so "txt" and ".txt" both give
			// "name.txt".
			return Path.Combine(
				parent, fileWithoutExtension + extension.EnsurePrefix("."));
		}

		/// <summary>
		/// Removes the invalid file characters.
		/// </summary>
		/// <param name="fileName">The file name.</param>
		/// <param name="doRemoveInvalidAccessChars">Indicates whether the
		/// invalid Microsoft Access chars shall also be removed</param>
		/// <returns>The file name without invalid chars.</returns>
		public static string RemoveInvalidFileChars(
			this string fileName,
			string replaceWith = "",
			bool doRemoveInvalidAccessChars = false)
		{
			if (fileName is null) return null;
			
			foreach (var c in Path.GetInvalidFileNameChars())
				fileName = fileName.Replace(c.ToString(), replaceWith);

			// The invalid file-name characters are always stripped; the Access set of ';', ']' and
			// '[' is applied only on request.
			var invalidAccessChars = GetInvalidMSAccessChars();
			if (doRemoveInvalidAccessChars)
			{
				foreach (var c in invalidAccessChars)
					fileName = fileName.Replace(c.ToString(), replaceWith);
			}

			return fileName;
		}

		private static IEnumerable<char> GetInvalidMSAccessChars()
		{
			return new List<char> { ';', ']', '[' };
		}

		/// <summary>
		/// One NLog logger per class, named after FileExtensions.
		/// </summary>
		private static Logger Logger { get; } = LogManager.GetCurrentClassLogger();
	}
}
