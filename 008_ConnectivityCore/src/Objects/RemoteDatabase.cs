/*
 * Mutable settings for a remote database: an enabled switch, a protocol name and a transfer folder
 * path.
 */
using System;

namespace Connectivity.Core.Objects
{
    public class RemoteDatabase
    {
        public bool Enabled
        {
            get
            {
                return this.m_enabled;
            }
            set
            {
                this.m_enabled = value;
            }
        }

        public string Protocol
        {
            get
            {
                return this.m_protocol;
            }
            set
            {
                this.m_protocol = value;
            }
        }

        public string TransferLocation
        {
            get
            {
                return this.m_transferLocation;
            }
            set
            {
                this.m_transferLocation = value;
            }
        }

        /// <summary>
        /// Without explicit values an instance is disabled, uses protocol "tcp" and has an empty
        /// transfer location.
        /// </summary>
        bool m_enabled;
        string m_protocol = "tcp";
        string m_transferLocation = String.Empty;


    }
}
