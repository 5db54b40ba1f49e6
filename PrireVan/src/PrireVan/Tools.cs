/*
 * Static helpers for file and folder work, text and XML conversions, and packing values into byte
 * buffers. Most file methods report their outcome in a clsResult (eResultType, sFreeText,
 * sErrDescription) rather than by throwing. They first pass the folder through ValidateFolderName,
 * which appends a backslash so that folder and file name can be joined by plain concatenation.
 * Batch methods list the matching files and hand each one to the matching single-file method,
 * counting failures. Rename is a copy to the new name followed by deletion of the source, done
 * through File_CopyOne. ElementConverterA and ElementConverterE read or write one value at a
 * moving index in a byte buffer, and DisposeObject clears and disposes objects by reflection.
 */
#region Usings

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Serialization;
using Newtonsoft.Json;

#endregion

namespace PrireVan
{
	/// <summary>
	/// A static class with no fields, so its methods share no state and can be called in any order;
	/// each method works only from its arguments and the file system.
	/// </summary>
	public static class Tools
	{

		/// <summary>
		/// yes is 0 and no is 1, so default(eYesNo) or an unset field means yes; Yes and No are
		/// aliases carrying the same values.
		/// </summary>
		public enum eYesNo : byte
		{
			yes = 0,
			no = 1,
			Yes = yes,
			No = no
		}

		/// <summary>
		/// FolderName is passed by ref, so the caller gets back the normalised name with the
		/// trailing backslash added or removed. Callers then build full paths as FolderName +
		/// FileName. With CreateFolderIfNotExist the returned result is the one from
		/// Folder_CreateNew, not the validation result.
		/// </summary>
		public static clsResult ValidateFolderName(ref string FolderName, bool CreateFolderIfNotExist = false, bool AddTrailingSlash = true, bool RemoveTrailingSlash = false)
		{
			clsResult eRes = new clsResult();

			if (FolderName == "")
			{
				eRes.sFreeText = "Folder Name is empty";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = "Folder Name is empty";
				return eRes;
			}

			// Names of three characters or fewer are rejected, so a drive root such as "C:\"
			// (length 3) fails while "C:\a" (length 4) passes.
			if (FolderName.Length <= 3)
			{
				eRes.sFreeText = "Folder Name is not valid";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = "Folder Name not long enough";
				return eRes;
			}

			// Example: "C:\Data" does not end in a backslash, so with AddTrailingSlash it becomes
			// "C:\Data\". "C:\Data\" already ends in one, so it is stripped only when
			// RemoveTrailingSlash is true. Passing both flags as false leaves the name unchanged.
			if (FolderName.LastIndexOf('\\') != (FolderName.Length - 1))
			{
				if (AddTrailingSlash)
					FolderName = FolderName + "\\";
			}
			else if (FolderName.LastIndexOf('\\') == (FolderName.Length - 1))
			{
				if (RemoveTrailingSlash)
					FolderName = FolderName.Substring(0, FolderName.Length - 1);
			}

			eRes.sFreeText = "Folder Name is valid.";
			eRes.eResultType = resultType.ok;

			// The result built above is discarded here, so on success the caller sees the
			// folder-creation text instead of "Folder Name is valid.".
			if (CreateFolderIfNotExist)
			{
				eRes = Folder_CreateNew(FolderName);
			}

			return eRes;
		}

		/// <summary>
		/// Reports ok both when the folder is created and when it already exists. Any exception
		/// from CreateDirectory is caught and its message is stored in sErrDescription.
		/// </summary>
		public static clsResult Folder_CreateNew(string FolderName)
		{
			clsResult eRes = new clsResult();

			try
			{
				if (!Directory.Exists(FolderName))
				{
					DirectoryInfo di = Directory.CreateDirectory(FolderName);
				}

				eRes.sFreeText = "Folder create successfully.";
				eRes.eResultType = resultType.ok;
				return eRes;
			}
			catch (Exception ex)
			{
				eRes.sFreeText = "Folder not create.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = ex.Message;
				return eRes;
			}
		}

		/// <summary>
		/// Res must be an existing object, because its fields are written on failure. On success
		/// Res is left exactly as the caller passed it and the file array is returned; on a missing
		/// folder or an exception the method returns null.
		/// </summary>
		public static FileInfo[] Folder_GetFiles(string FolderName, ref clsResult Res, string SearchPatern = "*.*", SearchOption SearchOption = SearchOption.TopDirectoryOnly)
		{
			try
			{
				if (!System.IO.Directory.Exists(FolderName))
				{
					Res.eResultType = resultType.error;
					Res.sFreeText = "Folder Not Exist";
					return null;

				}

				System.IO.DirectoryInfo di = new DirectoryInfo(FolderName);

				System.IO.FileInfo[] fi = di.GetFiles(SearchPatern, SearchOption);

				// DirectoryInfo has neither Clear nor Dispose, so this call only sets the local
				// reference to null; the returned FileInfo array is not affected.
				Tools.DisposeObject(ref di);
				return fi;

			}
			catch (Exception ex)
			{
				Res.sFreeText = "Function Failed.";
				Res.eResultType = resultType.error;
				Res.sErrDescription = ex.Message;
				return null;
			}
		}

		/// <summary>
		/// Appends Text to FilePath + FileName and creates the file if it does not exist yet. The
		/// folder is created first when CreateNotExistDirectory is yes, which is the default. If
		/// deletion is requested, matching files are removed from the folder before the write.
		/// </summary>
		public static clsResult File_AppendText(string FilePath, string FileName, string Text, eYesNo CreateNotExistDirectory = eYesNo.yes, eYesNo DeleteAllOtherFilesInDirWithSameType = eYesNo.no, string PatternOfFilesToBeDelete = "")
		{
			clsResult eRes = new clsResult();

			eRes = Tools.ValidateFolderName(ref FilePath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;

			if (!Directory.Exists(FilePath))
			{
				if (CreateNotExistDirectory == Tools.eYesNo.yes)
				{
					Directory.CreateDirectory(FilePath);
				}
				else
				{
					eRes.sFreeText = "The Target Folder {" + FilePath + "} Not Exist.";
					eRes.eResultType = resultType.error;
					return eRes;
				}
			}

			if (DeleteAllOtherFilesInDirWithSameType == eYesNo.yes)
			{
				// Deleting by type needs an extension to build the pattern from, so a name without
				// a dot stops the call before anything is deleted.
				if (FileName.LastIndexOf('.') < 0)
				{
					eRes.sFreeText = "Failed To Delete OtherFilesInDirWithSameType Due to File Name {" + FileName + "} Has No Extension.";
					eRes.eResultType = resultType.error;
					return eRes;
				}
				// A wildcard and the extension, dot included ("*.log" from "a.log"), are used as the
				// delete pattern and replace any pattern the caller gave. Since the target file has the same
				// extension, an existing copy of it is deleted before the append.
				PatternOfFilesToBeDelete = "*" + FileName.Substring(FileName.LastIndexOf('.'));
			}

			// The result of the delete is not checked, so the append goes ahead even if some or
			// all files could not be deleted.
			if (PatternOfFilesToBeDelete != "")
				File_DeleteFilesByPattern(FilePath, PatternOfFilesToBeDelete);

			try
			{
				File.AppendAllText(FilePath + FileName, Text);
			}
			catch (Exception ex)
			{
				eRes.sFreeText = "Failed To Write To File {" + FilePath + FileName + "} .";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = ex.ToString();
				return eRes;
			}

			// eResultType still holds ok from the validation step, so only the text needs changing
			// on success.
			eRes.sFreeText = "Write Text to File succeeded.";

			return eRes;
		}

		/// <summary>
		/// Renames one file in place by replacing every occurrence of StringToBeReplaced in its
		/// name. The folder and the file must already exist, and each check returns its own error.
		/// </summary>
		public static clsResult File_RenameOne(string FilePath, string FileName, string StringToBeReplaced, string NewString)
		{
			clsResult eRes = new clsResult();

			eRes = Tools.ValidateFolderName(ref FilePath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;


			if (!Directory.Exists(FilePath))
			{
				eRes.sFreeText = "Source Folder {" + FilePath + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			if (!File.Exists(FilePath + FileName))
			{
				eRes.sFreeText = "File {" + FilePath + FileName + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			try
			{
				// Rename is done as a copy to the new name with overwrite, followed by deletion of
				// the source. Example: "rep_old.txt" with "old" replaced by "new" is copied to
				// "rep_new.txt" and then "rep_old.txt" is deleted. An existing file with the new
				// name is overwritten.
				eRes = Tools.File_CopyOne(FilePath, FileName, FilePath, FileName.Replace(StringToBeReplaced, NewString), true, Tools.eYesNo.no, true);

				// A failed copy result is turned into an exception, so both failure paths end in
				// the same catch and produce the same message.
				if (eRes.eResultType != resultType.ok)
					throw new Exception(eRes.sErrDescription);
			}
			catch (Exception ex)
			{
				eRes.sFreeText = "Failed To Rename {" + FilePath + StringToBeReplaced + "}.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = ex.ToString();
				return eRes;
			}

			eRes.sFreeText = "File Successfully Renamed.";
			return eRes;
		}

		/// <summary>
		/// Applies File_RenameOne to every file in the top folder that matches SearchPattern, and
		/// goes on after a failure so that one bad file does not stop the rest.
		/// </summary>
		public static clsResult File_RenameMany(string FilePath, string SearchPattern, string StringToBeReplaced, string NewString)
		{
			clsResult eRes = new clsResult();
			int nFailCounter = 0;

			eRes = Tools.ValidateFolderName(ref FilePath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;


			if (!Directory.Exists(FilePath))
			{
				eRes.sFreeText = "Source Folder {" + FilePath + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			// Directory.GetFiles returns full paths and does not look into subfolders here.
			List<string> FilesFound
			  = Directory.GetFiles(FilePath, SearchPattern).ToList();


			if (FilesFound.Count > 0)
			{
				clsResult movRes = new clsResult();
				foreach (string FullFileName in FilesFound)
				{
					string FileNameWithoutPath = string.Empty;

					try
					{
						// Takes the text after the last backslash, turning "C:\Data\a.txt" into
						// "a.txt" for File_RenameOne, which joins it back to FilePath.
						FileNameWithoutPath = FullFileName.Substring(FullFileName.LastIndexOf("\\") + 1);

						movRes = File_RenameOne(FilePath, FileNameWithoutPath, StringToBeReplaced, NewString);

						if (movRes.eResultType != resultType.ok)
							throw new Exception(movRes.sFreeText);
					}
					catch (Exception ex)
					{
						if (nFailCounter > 0)
							eRes.sFreeText += "\n";

						eRes.sFreeText = "Failed To Rename {" + FilePath + FileNameWithoutPath + "}.";
						eRes.eResultType = resultType.error;
						if (eRes.sErrDescription != "")
							eRes.sErrDescription = ex.ToString();

						nFailCounter++;
					}
				}

				// The summary depends only on the counts: all failed gives "Failed Renaming All
				// The Files.", and any smaller non-zero count gives "Some". Either case is an
				// error.
				if (nFailCounter > 0)
				{
					eRes.eResultType = resultType.error;
					if (nFailCounter == FilesFound.Count)
					{
						eRes.sFreeText = "Failed Renaming All The Files.";
					}
					else
					{
						eRes.sFreeText = "Failed Renaming Some Of The Files.";
					}
				}
				else
				{
					eRes.sFreeText = "Successfully Rename all Files.";
					eRes.eResultType = resultType.ok;
				}

				return eRes;
			}
			else
			{
				// An empty match is treated as an error, not as a success that did nothing.
				eRes.sFreeText = "No Files Found in {" + FilePath + "} That Match the {" + SearchPattern + "} Pattern.";
				eRes.eResultType = resultType.error;
				return eRes;
			}

		}

		/// <summary>
		/// Deletes every top-level file in FilesPath that matches SearchPattern and counts the
		/// deletions that succeed.
		/// </summary>
		public static clsResult File_DeleteFilesByPattern(string FilesPath, string SearchPattern)
		{
			clsResult eRes = null;
			int nDeleteAttemptedCounter = 0;
			int nFailCounter = 0;

			eRes = Tools.ValidateFolderName(ref FilesPath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;

			// A new result replaces the validation result, so its "Folder Name is valid." text
			// does not carry over into the outcome.
			eRes = new clsResult();

			// An empty pattern is rejected before any listing. File_CreateFromByteArray relies on
			// this when it is called with its default empty pattern, so nothing is deleted in that
			// case.
			if (SearchPattern == "")
			{
				eRes.sFreeText = "Invalid Pattern";
				eRes.eResultType = resultType.error;
				return eRes;
			}

			List<string> FilesFound
			  = Directory.GetFiles(FilesPath, SearchPattern).ToList();


			if (FilesFound.Count > 0)
			{
				foreach (string FileToDelete in FilesFound)
				{
					try
					{
						File.Delete(FileToDelete);
						// The counter is increased only after File.Delete returns, so it counts
						// successful deletions and is used as the total in the success message.
						nDeleteAttemptedCounter++;
					}
					catch (Exception ex)
					{
						if (nFailCounter > 0)
							eRes.sFreeText += "\n";

						eRes.sFreeText = "Failed To Delete File {" + FileToDelete + "} ";
						eRes.eResultType = resultType.error;
						if (eRes.sErrDescription != "")
							eRes.sErrDescription = ex.ToString();

						nFailCounter++;
					}
				}

				// A partial failure is reported as ok with a warning text; only the case where
				// every file fails is an error. File_DeleteMany reports partial failure as an
				// error instead.
				if (nFailCounter > 0)
				{
					if (nFailCounter == FilesFound.Count)
					{
						eRes.eResultType = resultType.error;
						eRes.sFreeText = "Failed Deleting All The Files.";
					}
					else
					{
						eRes.eResultType = resultType.ok;
						eRes.sFreeText = "No All Files Were Deleted. See Details About Files That Didn't Delete.";
					}
				}
				else
				{
					eRes.sFreeText = "Successfully Delete All Files. Total Files Deleted: " + nDeleteAttemptedCounter;
					eRes.eResultType = resultType.ok;
				}

				return eRes;
			}
			else
			{
				eRes.sFreeText = "No Files Found in {" + FilesPath + "} That Match the {" + SearchPattern + "} Pattern.";
				eRes.eResultType = resultType.error;
				return eRes;
			}
		}

		/// <summary>
		/// Deletes FilePath + FileName after checking that both the folder and the file exist. Each
		/// missing item gives an error whose sErrDescription repeats the text.
		/// </summary>
		public static clsResult File_DeleteOne(string FilePath, string FileName)
		{
			clsResult eRes = new clsResult();

			eRes = Tools.ValidateFolderName(ref FilePath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;


			if (!Directory.Exists(FilePath))
			{
				eRes.sFreeText = "Source Folder {" + FilePath + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			if (!File.Exists(FilePath + FileName))
			{
				eRes.sFreeText = "File {" + FilePath + FileName + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			try
			{
				File.Delete(FilePath + FileName);
			}
			catch (Exception ex)
			{
				eRes.sFreeText = "Failed To Delete {" + FilePath + FileName + "}.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = ex.Message;
				return eRes;
			}

			eRes.sFreeText = "File Successfully Deleted.";
			return eRes;
		}

		/// <summary>
		/// Batch form of File_DeleteOne. Any failure, even one file out of many, makes the whole
		/// result an error.
		/// </summary>
		public static clsResult File_DeleteMany(string FilesPath, string SearchPattern)
		{
			clsResult eRes = new clsResult();
			int nFailCounter = 0;

			eRes = Tools.ValidateFolderName(ref FilesPath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;

			if (!Directory.Exists(FilesPath))
			{
				eRes.sFreeText = "Source Folder {" + FilesPath + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			List<string> FilesFound
			  = Directory.GetFiles(FilesPath, SearchPattern).ToList();

			if (FilesFound.Count > 0)
			{
				foreach (string FilePath in FilesFound)
				{
					try
					{
						// Path.GetFileName strips the folder part; File_DeleteOne then rebuilds
						// the full path from FilesPath.
						string FileNameOnly = System.IO.Path.GetFileName(FilePath);

						clsResult delRes = File_DeleteOne(FilesPath, FileNameOnly);

						if (delRes.eResultType != resultType.ok)
							throw new Exception(delRes.sFreeText);
					}
					catch (Exception ex)
					{
						nFailCounter++;
						if (eRes.sFreeText != "")
							eRes.sFreeText += "\n";

						eRes.sFreeText = "Failed To Delete {" + FilesPath + "}.";
						eRes.eResultType = resultType.error;
						if (eRes.sErrDescription != "")
							eRes.sErrDescription = ex.ToString();
					}
				}

				if (nFailCounter > 0)
				{
					eRes.eResultType = resultType.error;
					if (nFailCounter == FilesFound.Count)
					{
						eRes.sFreeText = "Failed Deleting All The Files.";
					}
					else
					{
						eRes.sFreeText = "Failed Deleting Some Of The Files.";
					}
				}
				else
				{
					eRes.sFreeText = "Files Successfully Deleted.";
					eRes.eResultType = resultType.ok;
				}

				return eRes;
			}
			else
			{
				eRes.sFreeText = "No Files Found in {" + FilesPath + "} That Match the {" + SearchPattern + "} Pattern.";
				eRes.eResultType = resultType.error;
				return eRes;
			}

		}

		/// <summary>
		/// Copies one file between folders. An empty TargetFileName keeps the source name. The
		/// target folder is created unless CreateNotExistTargetDirectory is no, and with
		/// DeleteSource the call acts as a move.
		/// </summary>
		public static clsResult File_CopyOne(string SourcePath, string SourceFileName, string TargetPath, string TargetFileName, bool OveriteExist, eYesNo CreateNotExistTargetDirectory = eYesNo.yes, bool DeleteSource = false)
		{
			clsResult eRes = new clsResult();

			eRes = Tools.ValidateFolderName(ref SourcePath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;

			eRes = Tools.ValidateFolderName(ref TargetPath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;


			if (!Directory.Exists(SourcePath))
			{
				eRes.sFreeText = "Source Folder {" + SourcePath + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			if (!Directory.Exists(TargetPath))
			{
				if (CreateNotExistTargetDirectory == eYesNo.yes)
				{
					eRes = Folder_CreateNew(TargetPath);

					if (eRes.eResultType != resultType.ok)
						return eRes;

				}
				else
				{
					eRes.sFreeText = "Target Folder {" + TargetPath + "} Not Exist.";
					eRes.eResultType = resultType.error;
					eRes.sErrDescription = eRes.sFreeText;
					return eRes;
				}
			}

			// The source file is checked only after the target folder has been made, so a missing
			// source file can still leave a newly created target folder behind.
			if (!File.Exists(SourcePath + SourceFileName))
			{
				eRes.sFreeText = "File {" + SourcePath + SourceFileName + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			if (TargetFileName == "")
				TargetFileName = SourceFileName;

			if (File.Exists(TargetPath + TargetFileName) && !OveriteExist)
			{
				// Without overwrite the copy gets a new target name; the timestamp in the name
				// depends on the culture's date format.
				TargetFileName = TargetFileName + " - Copy - " + DateTime.Now.ToString().Replace(@"\", "").Replace(@"/", "").Replace(":", "").Replace(" ", "");
			}

			try
			{
				// With OveriteExist false, the target name was already changed above when a file
				// of that name existed, so in the normal case the copy does not collide.
				File.Copy(SourcePath + SourceFileName, TargetPath + TargetFileName, OveriteExist);
				// The source is deleted only after File.Copy returns. If that delete throws, the
				// copy stays in place but the result still reports a failed copy.
				if (DeleteSource)
				{
					File.Delete(SourcePath + SourceFileName);
				}
			}
			catch (Exception ex)
			{
				eRes.sFreeText = "Failed To Copy {" + SourcePath + SourceFileName + "} To {" + TargetPath + TargetFileName + "}.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = ex.Message;
				return eRes;
			}

			eRes.sFreeText = "File Successfully Copied.";
			eRes.eResultType = resultType.ok;
			return eRes;
		}

		/// <summary>
		/// Copies every file matching SearchPattern into the single TargetPath, keeping each file
		/// name. Failures are counted and the loop continues with the next file.
		/// </summary>
		public static clsResult File_CopyMany(string SourcePath, string TargetPath, string SearchPattern, SearchOption SearchOption, bool OveriteExist, eYesNo CreateNotExistTargetDirectory = eYesNo.yes, bool DeleteSource = false)
		{
			clsResult eRes = new clsResult();
			int nFailCounter = 0;

			eRes = Tools.ValidateFolderName(ref SourcePath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;

			eRes = Tools.ValidateFolderName(ref TargetPath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;


			if (!Directory.Exists(SourcePath))
			{
				eRes.sFreeText = "Source Folder {" + SourcePath + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			if (!Directory.Exists(TargetPath))
			{
				if (CreateNotExistTargetDirectory == eYesNo.yes)
				{
					eRes = Folder_CreateNew(TargetPath);

					if (eRes.eResultType != resultType.ok)
						return eRes;

				}
				else
				{
					eRes.sFreeText = "Target Folder {" + TargetPath + "} Not Exist.";
					eRes.eResultType = resultType.error;
					eRes.sErrDescription = eRes.sFreeText;
					return eRes;
				}
			}

			// With SearchOption.AllDirectories, each file is copied from its own subfolder into
			// TargetPath.
			List<string> FilesFound
			  = Directory.GetFiles(SourcePath, SearchPattern, SearchOption).ToList();

			if (FilesFound.Count > 0)
			{
				clsResult movRes = new clsResult();
				foreach (string FilePath in FilesFound)
				{
					try
					{
						string FileNameOnly = FilePath.Substring(FilePath.LastIndexOf("\\") + 1);

						// Path.GetDirectoryName returns the folder without a trailing backslash;
						// File_CopyOne adds it back through its own validation. The flag for
						// creating the target folder is passed on to each copy.
						movRes = File_CopyOne(System.IO.Path.GetDirectoryName(FilePath), FileNameOnly, TargetPath, FileNameOnly, OveriteExist, CreateNotExistTargetDirectory, DeleteSource);

						if (movRes.eResultType != resultType.ok)
							throw new Exception(movRes.sFreeText);
					}
					catch (Exception ex)
					{
						if (nFailCounter > 0)
							eRes.sFreeText += "\n";

						// Each failure overwrites the text, so after the loop sFreeText holds the
						// message of the last file that failed.
						eRes.sFreeText = movRes.sFreeText;
						eRes.eResultType = resultType.error;
						if (eRes.sErrDescription != "")
							eRes.sErrDescription = ex.ToString();

						nFailCounter++;
					}
				}

			}
			else
			{
				eRes.sFreeText = "No Files Found in {" + SourcePath + "} That Match the {" + SearchPattern + "} Pattern.";
				eRes.eResultType = resultType.error;
				return eRes;
			}
			// Any failure counted in the loop is reported as an error.
			if (nFailCounter > 0)
			{
				eRes.eResultType = resultType.error;
				return eRes;
			}
			eRes.sFreeText = "File Successfully Copied.";
			eRes.eResultType = resultType.ok;

			return eRes;
		}

		/// <summary>
		/// Moves FileName from SourcePath to TargetPath under the same name. The OveriteExist
		/// argument is not read here.
		/// </summary>
		public static clsResult File_MoveOne(string SourcePath, string TargetPath, string FileName, bool OveriteExist, eYesNo CreateNotExistTargetDirectory = eYesNo.yes)
		{
			clsResult eRes = new clsResult();

			eRes = Tools.ValidateFolderName(ref SourcePath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;
			eRes = Tools.ValidateFolderName(ref TargetPath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;


			if (!Directory.Exists(SourcePath))
			{
				eRes.sFreeText = "Source Folder {" + SourcePath + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			if (!Directory.Exists(TargetPath))
			{
				if (CreateNotExistTargetDirectory == eYesNo.yes)
				{
					Folder_CreateNew(TargetPath);
				}
				else
				{
					eRes.sFreeText = "Target Folder {" + TargetPath + "} Not Exist.";
					eRes.eResultType = resultType.error;
					eRes.sErrDescription = eRes.sFreeText;
					return eRes;
				}
			}

			if (!File.Exists(SourcePath + FileName))
			{
				eRes.sFreeText = "File {" + SourcePath + FileName + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			try
			{
				// File.Move throws when the target file already exists; the catch turns that into
				// an error result.
				File.Move(SourcePath + FileName, TargetPath + FileName);
			}
			catch (Exception ex)
			{
				eRes.sFreeText = "Failed To Move {" + SourcePath + FileName + "} To {" + TargetPath + "}.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = ex.Message;
				return eRes;
			}

			eRes.sFreeText = "File Successfully Moved.";
			eRes.eResultType = resultType.ok;
			return eRes;
		}

		/// <summary>
		/// Moves every matching file, including those in subfolders when SearchOption is
		/// AllDirectories, flat into TargetPath. When no file matches, the loop does nothing and
		/// the result is ok, unlike the copy, rename and delete batch methods.
		/// </summary>
		public static clsResult File_MoveMany(string SourcePath, string TargetPath, string SearchPattern, SearchOption SearchOption, bool OveriteExist, eYesNo CreateNotExistTargetDirectory = eYesNo.yes)
		{
			clsResult eRes = new clsResult();

			eRes = Tools.ValidateFolderName(ref SourcePath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;

			eRes = Tools.ValidateFolderName(ref TargetPath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;


			if (!Directory.Exists(SourcePath))
			{
				eRes.sFreeText = "Source Folder {" + SourcePath + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			if (!Directory.Exists(TargetPath))
			{
				if (CreateNotExistTargetDirectory == eYesNo.yes)
				{
					Folder_CreateNew(TargetPath);
				}
				else
				{
					eRes.sFreeText = "Target Folder {" + TargetPath + "} Not Exist.";
					eRes.eResultType = resultType.error;
					eRes.sErrDescription = eRes.sFreeText;
					return eRes;
				}
			}

			try
			{
				// The listing is inside the try, so an exception from Directory.GetFiles also ends
				// in the error result and is not thrown to the caller.
				List<string> FilesFound
				  = Directory.GetFiles(SourcePath, SearchPattern, SearchOption).ToList();

				bool bMoveFailed = false;
				foreach (string FullFileName in FilesFound)
				{
					// A failed move is noted and the rest are still tried; the failure then
					// reaches the catch.
					if (File_MoveOne(System.IO.Path.GetDirectoryName(FullFileName), TargetPath, System.IO.Path.GetFileName(FullFileName), OveriteExist, eYesNo.yes).eResultType != resultType.ok)
						bMoveFailed = true;
				}
				if (bMoveFailed)
					throw new Exception("Not all files were moved.");
			}
			catch (Exception ex)
			{
				eRes.sFreeText = "Failed To Move {" + SourcePath + "} To {" + TargetPath + "}.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = ex.Message;
				return eRes;
			}

			eRes.sFreeText = "Files Successfully Moved.";
			eRes.eResultType = resultType.ok;
			return eRes;
		}

		/// <summary>
		/// Reads the whole file into FileContent. The caller's array is replaced only when the read
		/// succeeds and is left untouched on every error path.
		/// </summary>
		public static clsResult File_ReadBinaryFile(string FilePath, string FileName, ref byte[] FileContent)
		{
			clsResult eRes = new clsResult();

			eRes = Tools.ValidateFolderName(ref FilePath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;

			if (!Directory.Exists(FilePath))
			{
				eRes.sFreeText = "Source Folder {" + FilePath + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			if (!File.Exists(FilePath + FileName))
			{
				eRes.sFreeText = "File {" + FilePath + FileName + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}


			try
			{
				FileStream f = new FileStream(FilePath + FileName, FileMode.Open, FileAccess.Read);
				BinaryReader br = new BinaryReader(f);
				// The byte count comes from FileInfo.Length and is cast to int for ReadBytes.
				long numBytes = new FileInfo(FilePath + FileName).Length;
				FileContent = br.ReadBytes((int)numBytes);

				f.Close();
				f.Dispose();
			}
			catch (Exception ex)
			{
				eRes.sFreeText = "Failed To Read File {" + FilePath + FileName + "} .";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = ex.ToString();
				return eRes;
			}

			// eResultType is still ok from the validation step, so a successful read returns ok
			// with this text.
			eRes.sFreeText = "File {" + FilePath + FileName + "} Successfully Read.";
			return eRes;
		}

		/// <summary>
		/// Reads the whole file as text into FileContent. The caller's string is replaced only on
		/// success.
		/// </summary>
		public static clsResult File_ReadTextFile(string FilePath, string FileName, ref string FileContent)
		{
			clsResult eRes = new clsResult();

			eRes = Tools.ValidateFolderName(ref FilePath, false, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;

			if (!Directory.Exists(FilePath))
			{
				eRes.sFreeText = "Source Folder {" + FilePath + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			if (!File.Exists(FilePath + FileName))
			{
				eRes.sFreeText = "File {" + FilePath + FileName + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}


			try
			{

				// File.ReadAllText detects the encoding from a byte order mark and otherwise reads
				// the file as UTF-8.
				FileContent = File.ReadAllText(FilePath + FileName);

			}
			catch (Exception ex)
			{
				eRes.sFreeText = "Failed To Read File {" + FilePath + FileName + "} .";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = ex.ToString();
				return eRes;
			}

			eRes.sFreeText = "File {" + FilePath + FileName + "} Successfully Read.";
			return eRes;
		}

		/// <summary>
		/// Writes ByteArr as the file FilePath + FileName. The folder must already exist, because
		/// it is not created here. The result text is not changed on success, so it keeps the
		/// validation message.
		/// </summary>
		public static clsResult File_CreateFromByteArray(string FilePath, string FileName, byte[] ByteArr, eYesNo deleteAllOthers = eYesNo.no, string PatternOfFilesToBeDelete = "")
		{
			clsResult eRes = new clsResult();

			// Only three arguments are passed, so RemoveTrailingSlash takes its default of false
			// and the name ends with a backslash.
			eRes = Tools.ValidateFolderName(ref FilePath, false, true);
			if (eRes.eResultType == resultType.error)
				return eRes;

			if (!Directory.Exists(FilePath))
			{
				eRes.sFreeText = "Source Folder {" + FilePath + "} Not Exist.";
				eRes.eResultType = resultType.error;
				eRes.sErrDescription = eRes.sFreeText;
				return eRes;
			}

			// PatternOfFilesToBeDelete is used as given. With its default empty value
			// File_DeleteFilesByPattern returns "Invalid Pattern" and nothing is deleted, and that
			// result is not checked.
			if (deleteAllOthers == eYesNo.yes)
			{
				File_DeleteFilesByPattern(FilePath, PatternOfFilesToBeDelete);
			}

			try
			{
				// WriteAllBytes creates the file, or replaces an existing one completely.
				System.IO.File.WriteAllBytes(FilePath + FileName, ByteArr);
				eRes.eResultType = resultType.ok;
			}
			catch (Exception ex)
			{
				eRes.sErrDescription = ex.Message;
				// The "u" format gives "yyyy-MM-dd HH:mm:ssZ"; removing the Z leaves "yyyy-MM-dd
				// HH:mm:ss", in local time because DateTime.Now is used.
				eRes.sErrDateTime = DateTime.Now.ToString("u").Replace("Z", "");
				eRes.sClassName = "Tools";
				eRes.sMethodName = System.Reflection.MethodInfo.GetCurrentMethod().Name;
				eRes.eResultType = resultType.error;
			}

			return eRes;
		}

		/// <summary>
		/// Takes a full path and returns the size in bytes, or -1 when no file exists at that path,
		/// so the caller can tell a missing file from an empty one (size 0).
		/// </summary>
		public static long File_GetFileSize(string FileName)
		{
			long fileSize = -1;
			if (System.IO.File.Exists(FileName))
			{
				System.IO.FileInfo fi = new System.IO.FileInfo(FileName);
				fileSize = fi.Length;
			}
			return fileSize;
		}

		/// <summary>
		/// Parses a string of hexadecimal digit pairs into bytes, one byte for each two characters.
		/// </summary>
		public static byte[] Convert_StringToBytes(string str)
		{
			byte[] retBytes;
			try
			{
				// Trace for "0A1F": the even indexes 0 and 2 take "0A" and "1F", giving bytes 10
				// and 31. An odd length makes the last Substring run past the end and throw, and a
				// non-hex pair makes Convert.ToByte throw FormatException; both reach the caller.
				retBytes = Enumerable.Range(0, str.Length)
					 .Where(x => x % 2 == 0)
					 .Select(x => Convert.ToByte(str.Substring(x, 2), 16))
					 .ToArray();
			}
			catch (Exception)
			{
				throw;
			}

			return retBytes;
		}

		/// <summary>
		/// Appends each character's code in uppercase hex with no padding. For example "AB" gives
		/// "4142", while a newline (code 10) gives just "A". Characters below 16 therefore yield
		/// one digit and those above 255 more than two.
		/// </summary>
		public static string Convert_StringToHex(string str)
		{

			string retStr = "";
			try
			{
				char[] chars = str.ToCharArray();
				foreach (char c in chars)
				{
					int num = Convert.ToInt32(c);
					string hex = string.Format("{0:X}", num);
					retStr += hex;
				}
			}
			catch (Exception)
			{
				throw;
			}

			return retStr;
		}

		/// <summary>
		/// Loads sFreeText of a result as XML. An error result returns an empty document without
		/// parsing anything. Invalid XML text makes LoadXml throw to the caller.
		/// </summary>
		public static XmlDocument Convert_ObjResToXmlDoc(clsResult Res)
		{
			XmlDocument xmlDoc;
			try
			{
				xmlDoc = new XmlDocument();
				// A null resolver stops the document from fetching external resources such as a
				// DTD referenced in the text.
				xmlDoc.XmlResolver = null;
				if (Res.eResultType == resultType.error)
				{
					return xmlDoc;
				}
				xmlDoc.LoadXml(Res.sFreeText);

			}
			catch (Exception)
			{
				throw;
			}

			return xmlDoc;
		}

		/// <summary>
		/// Only one input is used, chosen by convertType: sXml for XMLToJson and sJson for
		/// JSonToXML. Any other value returns "", and exceptions from parsing reach the caller.
		/// </summary>
		public static string Convert_XmlJSon(string sXml, string sJson, eActionXmlJson convertType)
		{
			string output = "";
			try
			{
				XmlDocument doc;
				if (convertType == eActionXmlJson.XMLToJson)
				{
					doc = new XmlDocument();
					doc.XmlResolver = null;
					doc.LoadXml(sXml);
					output = Newtonsoft.Json.JsonConvert.SerializeXmlNode(doc);
				}
				if (convertType == eActionXmlJson.JSonToXML)
				{
					doc = new XmlDocument();
					// Newtonsoft builds the XML from the JSON, which must map to a single root
					// element, and OuterXml returns it as one string.
					doc = Newtonsoft.Json.JsonConvert.DeserializeXmlNode(sJson);
					if (doc != null)
						output = doc.OuterXml;
				}
			}
			catch (Exception)
			{
				throw;
			}
			return output;
		}

		/// <summary>
		/// Serialises Obj with XmlSerializer into FilePath + FileName. The folder is created if
		/// needed. On success the result is the folder-creation result from ValidateFolderName.
		/// </summary>
		public static clsResult SaveObjectAsXMLFile(string FilePath, string FileName, System.Object Obj)
		{
			clsResult eRes = new clsResult();

			// The first argument true makes ValidateFolderName call Folder_CreateNew, so a missing
			// folder is created before the write.
			eRes = Tools.ValidateFolderName(ref FilePath, true, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;

			if (Obj != null)
			{
				try
				{
					XmlSerializer objXmlSerializer = null;
					// The serializer is built from the runtime type of Obj, so a derived object is
					// written with its own members.
					objXmlSerializer = new XmlSerializer(Obj.GetType());
					// Path.Combine with a single element returns it unchanged. StreamWriter
					// creates the file or overwrites an existing one.
					StreamWriter objWriter = new StreamWriter(System.IO.Path.Combine(new String[] { FilePath + FileName }));
					objXmlSerializer.Serialize(objWriter, Obj);
					objWriter.Close();

					objXmlSerializer = null;
					Tools.DisposeObject(ref objWriter);
				}
				catch (Exception ex)
				{
					eRes.sFreeText = "Error Saving Object {" + Obj.GetType().Name + "} To File {" + FilePath + FileName + "}.";
					eRes.sErrDescription = ex.ToString();
					eRes.eResultType = resultType.error;
				}
			}
			else
			{
				eRes.sFreeText = "Object Is Not Set.";
				eRes.eResultType = resultType.error;
			}
			return eRes;
		}

		/// <summary>
		/// Deserialises the XML file into Obj. As in SaveObjectAsXMLFile, the folder is created
		/// when it does not exist, and a missing file is reported as an error.
		/// </summary>
		public static clsResult LoadXMLFileToObject<T>(string FilePath, string FileName, ref T Obj)
		{
			clsResult eRes = new clsResult();

			eRes = Tools.ValidateFolderName(ref FilePath, true, true, false);
			if (eRes.eResultType == resultType.error)
				return eRes;

			if (File.Exists(FilePath + FileName))
			{
				try
				{
					XmlSerializer objXmlSerializer = null;
					// The serializer type comes from Obj.GetType(), so Obj must already hold an
					// instance of the expected type when the method is called.
					objXmlSerializer = new XmlSerializer(Obj.GetType());
					FileStream myFileStream = new FileStream(FilePath + FileName, FileMode.Open);
					// Obj is replaced only after Deserialize returns, so a failed load leaves the
					// caller's object as it was.
					Obj = (T)objXmlSerializer.Deserialize(myFileStream);
					myFileStream.Close();
					Tools.DisposeObject(ref myFileStream);
				}
				catch (Exception ex)
				{
					eRes.sFreeText = "Error Loading File {" + FilePath + FileName + "} To Object: {" + Obj.GetType().Name + "}.";
					eRes.sErrDescription = ex.ToString();
					eRes.eResultType = resultType.error;
				}
			}
			else
			{
				eRes.sFreeText = "File {" + FilePath + FileName + "} Not Found.";
				eRes.eResultType = resultType.error;
			}
			return eRes;
		}

		/// <summary>
		/// Calls Clear and then Dispose on obj by reflection, when HasMethod finds them, and
		/// finally sets the caller's variable to default(T). Each step has its own catch that
		/// swallows exceptions, so a failing Clear does not stop the Dispose step. A null obj is
		/// left as it is.
		/// </summary>
		public static void DisposeObject<T>(ref T obj)
		{
			Type myType = null;

			if (obj != null)
			{
				myType = obj.GetType();

				try
				{
					if (myType.IsArray)
					{
						MethodInfo objMethodInfo = myType.GetMethod("Clear"); //Get a reference to the Clear method
						int nL = (int)objMethodInfo.Invoke(null, new object[] { });
						Array.Clear((Array)(object)obj, 0, nL);
					}

					// For a non-array object, a public parameterless Clear, as on List<T> or
					// Dictionary, is invoked with no arguments.
					if (HasMethod(obj, "Clear"))
					{
						MethodInfo objMethodInfo = myType.GetMethod("Clear"); //Get a reference to the Clear method
						objMethodInfo.Invoke(obj, new object[] { }); //Execute the method
					}
				}
				catch (Exception)
				{

				}

				try
				{
					if (HasMethod(obj, "Dispose"))
					{
						MethodInfo objMethodInfo = myType.GetMethod("Dispose"); //Get a reference to the Dispose method
						objMethodInfo.Invoke(obj, new object[] { }); //Execute the method
					}
				}
				catch (Exception)
				{

				}
				// Because obj is passed by ref, the caller's own variable becomes null (or the
				// default value) here, not just a copy of it.
				obj = default(T);
			}
		}

		/// <summary>
		/// Returns false for a null object or an empty name. For "Dispose", a type that implements
		/// IDisposable also counts, found through a case-insensitive interface name lookup. Any
		/// other name is looked up as a public method.
		/// </summary>
		public static bool HasMethod<T>(T oObject, string MethodName)
		{
			if (oObject == null || string.IsNullOrEmpty(MethodName))
				return false;

			if (MethodName == "Dispose")
			{
				if (oObject.GetType().GetInterface("IDisposable", true) != null)
				{
					return true;
				}

			}

			// Type.GetMethod(string) throws AmbiguousMatchException when the name is overloaded,
			// so this check can throw rather than return false.
			return oObject.GetType().GetMethod(MethodName) != null;
		}

		/// <summary>
		/// fromByteArray has the same value as DATA_TO_PC (1), so the converters treat the two
		/// alike. Every value other than DATA_TO_PC takes the write branch.
		/// </summary>
		public enum DataDirection
		{
			DATA_TO_CONTROLLER
			, DATA_TO_PC
			, fromByteArray = DATA_TO_PC
		}

		/// <summary>
		/// Moves one value between Buff and Data_Type at Index, and advances Index past the bytes
		/// used. Calls can be chained to walk a buffer field by field. Enum values are handed to
		/// ElementConverterE.
		/// </summary>
		public static void ElementConverterA<T>(ref byte[] Buff, ref T Data_Type, DataDirection ConvertDirection, ref int Index)
		{
			byte[] bytes = null;
			int ChangeReadIndex = 0;
			int Size = 0;

			if (Data_Type.GetType().IsEnum)
			{
				ElementConverterE(ref Buff, ref Data_Type, ConvertDirection, ref Index);
				return;
			}

			// Reads use BitConverter, which follows the machine's byte order (little-endian on x86
			// and x64). A type not listed below leaves both Data_Type and Index unchanged.
			if (ConvertDirection == DataDirection.DATA_TO_PC)
			{
				if (Data_Type is short)
				{
					Data_Type = (T)(object)BitConverter.ToInt16(Buff, Index);
					Index = Index + 2;
				}
				else if (Data_Type is ushort)
				{
					Data_Type = (T)(object)BitConverter.ToUInt16(Buff, Index);
					Index = Index + 2;
				}
				else if (Data_Type is Int32)
				{
					// Example: an Int32 read at Index 4 takes bytes 4 to 7 and leaves Index at 8,
					// ready for the next field.
					Data_Type = (T)(object)BitConverter.ToInt32(Buff, Index);
					Index = Index + 4;
				}
				else if (Data_Type is UInt32)
				{
					Data_Type = (T)(object)BitConverter.ToUInt32(Buff, Index);
					Index = Index + 4;
				}
				else if (Data_Type is float)
				{
					Data_Type = (T)(object)BitConverter.ToSingle(Buff, Index);
					Index = Index + 4;
				}
				else if (Data_Type is byte)
				{
					Data_Type = (T)(object)Buff[Index];
					Index = Index + 1;
				}
				else if (Data_Type.GetType().Name == "Boolean" | Data_Type.GetType().Name == "bool")
				{
					// Any non-zero byte reads as true; the bool is boxed and unboxed as T.
					Data_Type = (T)(object)(Buff[Index] != 0);
					Index = Index + 1;
				}
			}
			else
			{
				// Writes use the width from SizeOfBasicType. A type that function does not list
				// gets width 0, so the loop below writes nothing and Index does not move.
				Size = SizeOfBasicType(Data_Type);
				bytes = new byte[Size];
				try
				{
					// The GetBytes overload is chosen by the value's runtime type. BitConverter
					// has no GetBytes(byte), so a byte value fails the lookup and goes to the
					// catch.
					bytes = (byte[])typeof(BitConverter).GetMethod("GetBytes", new Type[] { Data_Type.GetType() }).Invoke(null, new Object[] { Data_Type });
				}
				catch (Exception)
				{
					// The single-byte path: the boxed value is unboxed as a byte and stored at
					// Index, which then moves on by Size (1).
					Buff[Index] = (byte)(object)Data_Type;
					Index = Index + Size;
					return;
				}

				// The loop runs while ChangeReadIndex < Size and advances Index with it. Example:
				// a ushort 0x1234 written at Index 10 on a little-endian machine puts 0x34 at 10
				// and 0x12 at 11, and leaves Index at 12.
				for (ChangeReadIndex = 0; !(ChangeReadIndex > Size - 1); ChangeReadIndex++, Index++)
				{
					Buff[Index] = bytes[ChangeReadIndex];
				}
			}
		}

		/// <summary>
		/// Same contract as ElementConverterA, for enum values. The reads choose by the underlying
		/// type, and the width added to Index comes from the underlying type too.
		/// </summary>
		public static void ElementConverterE<T>(ref byte[] Buff, ref T Data_Type, DataDirection ConvertDirection, ref int Index)
		{
			byte[] bytes = null;
			int ReadToWriteSize = 0;
			int ChangeReadIndex = 0;
			Type enumType = Enum.GetUnderlyingType(Data_Type.GetType());
			// The width is that of the underlying type, e.g. 2 for an enum declared as ": short".
			ReadToWriteSize = System.Runtime.InteropServices.Marshal.SizeOf(enumType);

			if (ConvertDirection == DataDirection.DATA_TO_PC)
			{
				// The underlying type name is matched in lower case, so "Int32" matches "int32".
				// An underlying type not listed, such as Int64, reads nothing, but Index still
				// advances by its width.
				switch (enumType.Name.ToLower())
				{
					case "byte":
						Data_Type = (T)(object)Buff[Index];
						break;
					case "sbyte":
						Data_Type = (T)(object)Buff[Index];
						break;
					case "int32":
						Data_Type = (T)(object)BitConverter.ToInt32(Buff, Index);
						break;
					case "uint32":
						Data_Type = (T)(object)BitConverter.ToUInt32(Buff, Index);
						break;
					case "int16":
						Data_Type = (T)(object)BitConverter.ToInt16(Buff, Index);
						break;
					case "uint16":
						Data_Type = (T)(object)BitConverter.ToUInt16(Buff, Index);
						break;
				}
				Index = Index + ReadToWriteSize;
			}
			else //CONTROLLER
			{

				bytes = new byte[ReadToWriteSize];
				try
				{
					// The value is passed as its underlying type, so the matching GetBytes overload
					// is found; for byte there is none and the catch below writes the single byte.
					bytes = (byte[])typeof(BitConverter).GetMethod("GetBytes", new Type[] { enumType }).Invoke(null, new Object[] { Convert.ChangeType(Data_Type, enumType) });
				}
				catch (Exception)
				{
					Buff[Index] = (byte)(object)Data_Type;
					Index = Index + ReadToWriteSize;
					return;
				}

				// Copies the underlying type's bytes into Buff and advances Index by the same
				// width, as in ElementConverterA.
				for (ChangeReadIndex = 0; !(ChangeReadIndex > ReadToWriteSize - 1); ChangeReadIndex++, Index++)
				{
					Buff[Index] = bytes[ChangeReadIndex];
				}
			}
		}

		/// <summary>
		/// Returns the byte width used by ElementConverterA for its supported types: 2 for short
		/// and ushort, 4 for int, uint and float, and 1 for byte and bool. Any other type gives 0.
		/// </summary>
		public static int SizeOfBasicType<T>(T Data_Type)
		{
			if (Data_Type is short)
			{
				return 2;
			}
			else if (Data_Type is ushort)
			{
				return 2;
			}
			else if (Data_Type is Int32)
			{
				return 4;
			}
			else if (Data_Type is UInt32)
			{
				return 4;
			}
			else if (Data_Type is float)
			{
				return 4;
			}
			else if (Data_Type is byte)
			{
				return 1;
			}
			else if (Data_Type.GetType().Name == "Boolean" || Data_Type.GetType().Name == "bool")
			{
				return 1;
			}
			return 0;
		}

		/// <summary>
		/// Builds a timestamp string for use in file names. With the date, the text starts from the
		/// current culture's DateTime format, so its layout depends on the machine's settings.
		/// </summary>
		public static string GetCurrentTimeAsClearString(bool IncludeDate = true, bool IncludeSeconds = true, bool RemoveInvalidCharsForFileName = true)
		{
			// A plain list of characters not allowed in Windows file names, plus the space; it is
			// used with string.Replace, not as a regular expression.
			List<char> RegExList =
							 new List<char> { '<', '>', ':', '/', '\\', '|', '?', '*', '"', ' ' };

			string sCurTime = DateTime.Now.ToString();

			if (!IncludeDate)
			{
				// The parts are joined without zero padding, so 9:05:07 gives "957" and the length
				// of the result varies.
				sCurTime = DateTime.Now.Hour.ToString() + DateTime.Now.Minute.ToString();
				if (IncludeSeconds)
					sCurTime += DateTime.Now.Second.ToString();
			}
			else
			{
				if (!IncludeSeconds)
				{
					sCurTime = DateTime.Now.ToString();
					// Cutting at the last colon removes the seconds and anything after them in the
					// culture's format, so "10:30:15 PM" ends as "10:30".
					sCurTime = sCurTime.Substring(0, sCurTime.LastIndexOf(":"));
				}
			}

			// Each listed character becomes a space and then every space is removed, so "10:30"
			// becomes "1030".
			if (RemoveInvalidCharsForFileName)
			{
				char cReplaceWith = ' ';
				foreach (char cReg in RegExList)
				{
					sCurTime = sCurTime.Replace(cReg, cReplaceWith);
				}
				sCurTime = Regex.Replace(sCurTime, " ", "");
			}

			return sCurTime;
		}

		/// <summary>
		/// Selects the conversion direction in Convert_XmlJSon. A value outside these two makes
		/// that method return an empty string.
		/// </summary>
		public enum eActionXmlJson : byte
		{
			XMLToJson = 0,
			JSonToXML = 1
		}

	}
}
