// Stands in for the CAD host's electrical copy-design library: an electrical project file (.wdp) is read as a list of lines, the drawing entries among them are re-pointed.
using System;
using System.IO;

namespace AceCopyDesign
{
	/// <summary>One file of a copy or rename: its old path and its new name and folder.</summary>
	public class AceOperationNode
	{
		public enum FileOperationType
		{
			Copy,
			Modify,
			OperationRename,
			OperationReplaceXref
		}

		public AceOperationNode(string oldPath, string newName, string newDirectory, FileOperationType operation)
		{
			OldPath = oldPath;
			NewName = newName;
			NewDirectory = newDirectory;
			Operation = operation;
		}

		public string OldPath { get; private set; }
		public string NewName { get; private set; }
		public string NewDirectory { get; private set; }
		public FileOperationType Operation { get; private set; }
	}

	public class AceCDProject
	{
		public enum Error
		{
			Success = 0,
			E_NO_ERROR = 0,
			E_FILE_NOT_FOUND = 1,
			E_WRITE_FAILED = 2
		}

		/// <summary>
		/// Rewrites the project file: each line naming a node's old drawing (by full path or by
		/// file name) names its new one instead.
		/// </summary>
		public Error UpdateProject(string projectFile, AceOperationNode[] nodes)
		{
			if (!File.Exists(projectFile))
				return Error.E_FILE_NOT_FOUND;
			string[] lines = File.ReadAllLines(projectFile);
			for (int i = 0; i < lines.Length; i++)
			{
				foreach (AceOperationNode node in nodes)
				{
					if (node.Operation == AceOperationNode.FileOperationType.Modify || string.IsNullOrEmpty(node.OldPath))
						continue;
					string oldName = Path.GetFileName(node.OldPath);
					string entry = lines[i].Trim();
					if (string.Equals(entry, node.OldPath, StringComparison.OrdinalIgnoreCase))
						lines[i] = Path.Combine(node.NewDirectory ?? string.Empty, node.NewName);
					else if (string.Equals(Path.GetFileName(entry), oldName, StringComparison.OrdinalIgnoreCase) && entry.Length > 0)
						lines[i] = lines[i].Replace(oldName, node.NewName);
				}
			}
			try
			{
				File.WriteAllLines(projectFile, lines);
			}
			catch (IOException)
			{
				return Error.E_WRITE_FAILED;
			}
			return Error.Success;
		}
	}
}
