/*
 * Holds a label's values copied from a server record. File lookup, deletion and renaming go
 * through the Labels service the label was created with, each passing the label's own Id.
 * ResetServerState fills every field, so both the constructor and any later refresh go through it.
 */
using System;
using System.Collections;
using Connectivity.Proxies.Utils;
using Connectivity.Proxies.Document.DocumentServiceProxy;
using Connectivity.Proxies.Document;
using Connectivity.Services.Document.Server;
using LabelProxy = Connectivity.Proxies.Document.DocumentServiceProxy.Label;

namespace Connectivity.Services.Document
{
    public class Label
    {
        private long m_id;
        protected string m_name;
        protected string m_user;
        protected DateTime m_createDate;
        protected int m_labeledFilesCount;
        protected string m_comment;
        
        /// <summary>
        /// Service that GetFiles, DeleteLabel and UpdateLabel call.
        /// </summary>
        private Labels Labels;

        internal Label(LabelProxy serverState, Labels labelService)
        {
            Labels = labelService;
            ResetServerState(serverState);
        }

        /// <summary>
        /// Overwrites all six fields from the record, so after a refresh the label shows only the
        /// new server values.
        /// </summary>
        internal void ResetServerState(LabelProxy serverState)
        {           
            m_id = serverState.Id;            
            m_name = serverState.Name;
            m_comment = serverState.Comm;
            m_createDate = serverState.CreateDate;
            m_user = serverState.CreateUserName;           
            m_labeledFilesCount = serverState.NumFiles;
        }

        public long Id
        {
            get { return m_id; }
        }

        public string Name
        {
            get { return m_name; }
        }

        public string User
        {
            get { return m_user; }
        }

        public DateTime CreateDate
        {
            get { return m_createDate; }
        }

        public int FileCount
        {
            get { return m_labeledFilesCount; }
        }

        public string Comment
        {
            get { return m_comment; }
        }

        public override string ToString()
        {
            return this.Name;
        }
        
        public ArrayList GetFiles()
        {
            return this.Labels.GetFiles(this.Id);
        }

        public void DeleteLabel()
        {
            this.Labels.DeleteLabel(this.Id);
        }

        /// <summary>
        /// Passes this label with the new name and comment and returns whatever Labels.UpdateLabel
        /// returns; this method itself does not change the label's fields.
        /// </summary>
        public Label UpdateLabel(string labelName, string labelComment)
        {
            return this.Labels.UpdateLabel(this, labelName, labelComment);
        }

    }
}
