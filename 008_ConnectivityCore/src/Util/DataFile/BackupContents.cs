/*
 * Reads and writes the plain-text backup manifest named Contents.vbak, which sits either inside a
 * backup folder or as an entry in a single archive file, and fills or dumps a
 * Connectivity.Core.Objects.BackupContents. Open picks the source and sets FullPath, then Read
 * parses the lines in a fixed order: a date and version header, a vaults marker, name/path pairs
 * for each vault or library, a master line, and optional pre and post backup state IDs. Save
 * writes the same layout and encodes the version as one number that DetermineVersion decodes
 * again.
 */
using System;
using System.IO;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
namespace Connectivity.Core.Util.DataFile
{
    public class BackupContents
    {
		private static readonly string FileName = "Contents.vbak";

        private static readonly string DateTag = "Date : ";
        private static readonly string VersionTag = " Version:";
        private static readonly string VaultsTag = "Vaults :";

        //backward compatibility
        private static readonly string KvmTagv1 = "VaultMaster:";
        /// <summary>
        /// Read accepts any of the three master tags as the line that ends the vault list, so
        /// manifests written with older tags still parse; Save writes only KvmTagv3.
        /// </summary>
        private static readonly string KvmTagv2 = "KnowledgeVaultMaster:";

        /// <summary>
        /// Built from the configured system database name when the class is first used, so
        /// DatabaseConfiguration must be ready before any call here; for a database named X the tag
        /// is "X:".
        /// </summary>
        private static readonly string KvmTagv3 = DatabaseConfiguration.Instance().SystemDatabase.Name + ":";
        /// <summary>
        /// Written in place of a filestore path to mark an entry as a library rather than a vault.
        /// </summary>
        private static readonly string LibraryFilestoreTag = "CC_Null";

        private static readonly string PreBackupStateIdTag = "PreBackupStateID :";
        private static readonly string PostBackupStateIdTag = "PostBackupStateID :";

		public BackupContents()
		{
		}

        public static void Open(string path, Connectivity.Core.Objects.BackupContents contents)
		{
			// Set before reading so that a later Save writes back to the same location.
			contents.FullPath = path;
            string contentFileName = null;

			// Is backup file is in new format or in old format
            // First check whether path is diretory : if it is then the current format is used
            if(Directory.Exists(path))
            {
                contentFileName = Path.Combine(path, FileName);
                
                // open StreamReader to read backup content name from "contents.vbak".
                using (StreamReader sr = File.OpenText(contentFileName))
                {
                    Read(sr, contents);
                }  
            }
            else
            {
                FileInfo backupFile = new FileInfo(path);

                // A path that is neither a folder nor an existing file is rejected, and the path
                // is passed as the inner exception's message.
                if (!backupFile.Exists)
                {
                    throw new CoreException(CoreErrCodes.IllegalPath, new Exception(path));
                }
                
                // Otherwise the path is treated as an archive, and the manifest is read from its
                // entry of the same name.
                using (Stream zs = ZipUtils.GetFileStream(backupFile, FileName))
                {
                     Read(new StreamReader(zs), contents);
                }
            }
		}

        private static void Read(StreamReader contentsStream, Connectivity.Core.Objects.BackupContents contents)
		{
            // The first line must hold the date and version, as "Date : <date> Version:<number>";
            // the date is the text between the two tags, and the number follows the version tag.
            string line = contentsStream.ReadLine();

            if (line == null)
			{
                throw new CoreException(CoreErrCodes.ContentfileWrongFormatted);
			}
            line = line.Trim();
            int index = line.IndexOf(VersionTag);
            contents.BackupDate = line.Substring(DateTag.Length, index - DateTag.Length).Trim();
            // Get Version
            contents.Version = DetermineVersion(line.Substring(index, line.Length - index).Replace(VersionTag, string.Empty));

			// The second line is the vaults marker; only its presence is checked, not its text.
			line = contentsStream.ReadLine();
			if (line == null)
			{
                throw new CoreException(CoreErrCodes.ContentfileWrongFormatted);
			} 
			else // Get Vaults
			{
				string dbname = ReadTrimmedLine(contentsStream);
                
                // Entries come in pairs of lines, a database name and then its filestore path,
                // until a line equals one of the master tags; running out of lines first throws
                // below.
                for (; dbname != null && (dbname != KvmTagv1) && (dbname != KvmTagv2) && (dbname != KvmTagv3);
						 dbname = ReadTrimmedLine(contentsStream))
				{
                    string p = ReadTrimmedLine(contentsStream);

                    // Only the name and path come from the manifest; the other constructor values
                    // are fixed here.
                    if(p == LibraryFilestoreTag)
                    {
                        contents.KnowledgeLibraries.Add(new Objects.KnowledgeLibrary(0, dbname, Guid.Empty, null, DateTime.Now, 0));
                    }
                    else
                    {
                        contents.KnowledgeVaults.Add(new Objects.KnowledgeVault(0, dbname, p, Guid.Empty, DateTime.Now, 0));
                    }
				}

                // Reaching the end without a master line is an error; otherwise the tag line
                // itself, stripped of trailing spaces and colons, becomes the master name, so
                // "KnowledgeVaultMaster:" gives "KnowledgeVaultMaster".
                if (dbname == null)
                    throw new CoreException(CoreErrCodes.ContentfileWrongFormatted);

                //Get Vault Master
				contents.KnowledgeVaultMasterName = dbname.TrimEnd(new char[] { ' ', ':' });

                #region Pre and Post Backup state
                //
                // Looking for Pre/Post backup considering file can be v2 or v3
                //
                line = contentsStream.ReadLine();

                //this is V2 file
                if (line == null)
                    return;

                //check for Pre backup version
                if (!line.StartsWith(PreBackupStateIdTag))
                    throw new CoreException(CoreErrCodes.ContentfileWrongFormatted);

                // Files without state lines end after the master line and return early; when the
                // pre line exists, the post line must follow. An empty value after either tag
                // leaves that ID unset, which matches what Save writes when PreBackupStateID is
                // null.
                string idValue = line.Substring(PreBackupStateIdTag.Length).Trim();
                if (idValue != null && idValue.Length > 0)
                    contents.PreBackupStateID = new System.Guid(idValue);

                //get post backup version
                line = contentsStream.ReadLine();
                if (line == null || !line.StartsWith(PostBackupStateIdTag))
                    throw new CoreException(CoreErrCodes.ContentfileWrongFormatted);

                idValue = line.Substring(PostBackupStateIdTag.Length).Trim();
                if (idValue != null && idValue.Length > 0)
                    contents.PostBackupStateID = new System.Guid(idValue);
                #endregion
            } 
		}

        // Write back up content to contents.vbak file.
        public static void Save(Connectivity.Core.Objects.BackupContents contents)
		{
            // Always writes Contents.vbak under FullPath and replaces any existing file there.
            string contentFileName = Path.Combine(contents.FullPath, FileName);

            using (StreamWriter sw = File.CreateText(contentFileName))
            {
               // Write contentents.backup file in specific format.
                long version = contents.Version.MajorVersion * 100000 + contents.Version.MinorVersion * 10000 + contents.Version.SchemaVersion * 100;
                // The version is packed as Major*100000 + Minor*10000 + Schema*100, so 2.3.4
                // becomes 230400, which DetermineVersion decodes back into the same parts.
                sw.WriteLine(DateTag + contents.BackupDate + VersionTag + version.ToString());
                sw.WriteLine(VaultsTag);

				// Vaults are written before libraries; each gets a name line and then its
				// filestore path, or the library tag for a library, giving the pairs Read expects.
				foreach (KnowledgeVault vault in contents.KnowledgeVaults)
				{
                    sw.WriteLine(vault.DatabaseName);
                    sw.WriteLine(vault.NTFSRoot);
				}

                foreach (KnowledgeLibrary lib in contents.KnowledgeLibraries)
                {
                    sw.WriteLine(lib.DatabaseName);
                    sw.WriteLine(LibraryFilestoreTag);
                }

                // Only the current master tag is written, and no separate name follows it, so Read
                // takes the master name from this tag.
                sw.WriteLine(KvmTagv3);

                // State lines are written only when a post backup ID exists, so files without one
                // keep the shorter form that Read still accepts.
                if (contents.PostBackupStateID != null)
                {
                    sw.WriteLine(PreBackupStateIdTag + (contents.PreBackupStateID == null ? string.Empty : contents.PreBackupStateID.Value.ToString()));
                    sw.WriteLine(PostBackupStateIdTag + contents.PostBackupStateID.Value.ToString());
                }
            };
		}

        /// <summary>
        /// Returns null at the end of the stream so callers can still detect a missing line after
        /// trimming.
        /// </summary>
        private static string ReadTrimmedLine(StreamReader reader)
        {
            string s = reader.ReadLine();
            return s == null ? null : s.Trim();
        }

        /// <summary>
        /// Determine VaultVersion.
        /// </summary>
        /// <param name="version"></param>
        /// <returns></returns>
        private static VaultVersion DetermineVersion(string version)
        {
            // Convert.ToInt64 throws on text that is not a number, such as an empty version field.
            long iversion = Convert.ToInt64(version);

            switch (iversion)   // convert back to VaultVersion
            {
                // A few exact numbers map to fixed versions; any other value up to 90000 is
                // rejected.
                case 74:
                    return new VaultVersion("1.0.0");
                case 9:
                    return new VaultVersion("1.3.0");
                case 9001:
                    return new VaultVersion("2.0.0");
                case 90000:
                    return new VaultVersion("3.0.0");
                default:
                    if (iversion <= 90000)
                        throw new CoreException(CoreErrCodes.UnknownVersion);

                    // Larger values are split by place: for 230400, Major = 2, Minor = (230400 -
                    // 200000) / 10000 = 3, and Schema = (230400 - 200000 - 30000) / 100 = 4; the
                    // last two digits are dropped.
                    long MajorVersion = (long)(iversion / 100000);
                    long MinorVersion = (long)((iversion - MajorVersion * 100000) / 10000);
                    long SchemaProductVersion = (iversion - MajorVersion * 100000 - MinorVersion * 10000) / 100;

                    return new VaultVersion(MajorVersion, MinorVersion, SchemaProductVersion);
            }
        }
    }
}
