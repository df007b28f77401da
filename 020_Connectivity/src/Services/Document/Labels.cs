/*
 * Label operations against the document service. Each public method first raises BeginCall, then
 * calls DocumentServiceMethods with the inherited SecurityContext, and wraps the returned records.
 * Labels are wrapped as Label objects tied to this service, and labelled file entries as FilePath
 * objects tied to the Files service. Null arrays from the server become empty lists.
 */
using Connectivity.Proxies.Document.DocumentServiceProxy;
using DocumentServiceMethods = Connectivity.Proxies.Document.DocumentServiceMethods;
using System.Collections;
using System;

namespace Connectivity.Services.Document
{
	public sealed class Labels : Server.Base
	{
		private Folders    m_folderServices;
		private Files	   m_fileServices;

        internal Labels(Factory factory, Connectivity.Proxies.Utils.SecurityContext securityContext, Files fileServices)
            : base(factory, securityContext)
		{
			m_fileServices = fileServices;
			// Must follow the assignment above, because the folder service is read from the Files
			// object.
			m_folderServices = m_fileServices.FolderServices;
        }

		public ArrayList GetFiles(long labelId)
		{
			BeginCall(this, EventArgs.Empty);

			Connectivity.Proxies.Document.DocumentServiceProxy.FileFolder[] fileFolders = DocumentServiceMethods.GetFileFoldersByLabelId(SecurityContext, labelId);

			ArrayList filePathsArr = new ArrayList();

			if (fileFolders != null)
			{
				foreach (Connectivity.Proxies.Document.DocumentServiceProxy.FileFolder fileFolder in fileFolders)
				{
					// Each file/folder record becomes a FilePath bound to the shared Files
					// services.
					filePathsArr.Add(new FilePath(fileFolder, m_fileServices));
				}
			}

			return filePathsArr;
		}

		public void DeleteLabel(long labelId)
		{
			BeginCall(this, EventArgs.Empty);

			DocumentServiceMethods.DeleteLabel(SecurityContext, labelId);
		}

		public ArrayList GetAllLabels()
		{
			BeginCall(this, EventArgs.Empty);

			Connectivity.Proxies.Document.DocumentServiceProxy.Label[] labels = DocumentServiceMethods.GetAllLabels(SecurityContext);

			ArrayList labelsArr = new ArrayList();

			if (labels != null)
			{
				foreach (Connectivity.Proxies.Document.DocumentServiceProxy.Label label in labels)
				{
					labelsArr.Add(new Label(label, this));
				}
			}

			return labelsArr;
		}

		public Label AddLabel(Folder folder, string labelName, string labelComment)
		{
			BeginCall(this, EventArgs.Empty);

			Connectivity.Proxies.Document.DocumentServiceProxy.Label serverState = DocumentServiceMethods.AddLabel(SecurityContext,
				folder.Id, labelName, labelComment);

			return new Label(serverState, this);
		}

		public Label GetLabelByName(string labelName)
		{
			BeginCall(this, EventArgs.Empty);

			Connectivity.Proxies.Document.DocumentServiceProxy.Label serverState = DocumentServiceMethods.FindLabelByName(SecurityContext, labelName);

			// A returned Id of -1 is how the lookup reports a missing label, and it is turned into
			// null here.
			if (serverState.Id == -1)
				return null;

			return new Label(serverState, this);
		}

		public Label UpdateLabel(Label label, string newName, string newComment)
		{
			BeginCall(this, EventArgs.Empty);

			Connectivity.Proxies.Document.DocumentServiceProxy.Label serverState = DocumentServiceMethods.UpdateLabel(SecurityContext,
				label.Id, newName, newComment);

			// Updates the caller's Label in place from the server reply and returns that same
			// instance.
			label.ResetServerState(serverState);

			return label;
		}
	}
}
