/*
 * Pairs a BOM component definition with one instance of it and exposes their fields. Name and
 * XRefID read and write the component, while Quantity reads and writes the instance.
 */
using Connectivity.Proxies.Document.DocumentServiceProxy;

namespace Connectivity.Services.Document
{
    public class BOMItem
    {
        private BOMComp m_serverComponentDefinition = null;
        private BOMInst m_serverInstance = null;

        public BOMItem(BOMComp comp, BOMInst occ)
        {
            m_serverComponentDefinition = comp;
            m_serverInstance = occ;
        }

        public BOMComp ServerComponentDefinition
        {
            get { return m_serverComponentDefinition; }
        }

        public BOMInst ServerInstance
        {
            get { return m_serverInstance; }
        }

        public string Name
        {
            get { return m_serverComponentDefinition.Name; }
            set { m_serverComponentDefinition.Name = value; }
        }

        /// <summary>
        /// Reads 0 when the item was built without an instance; the setter writes straight to the
        /// instance.
        /// </summary>
        public int Quantity
        {
            get 
            {
                if (m_serverInstance != null)
                    return m_serverInstance.Quant;
                return 0;
            }
            set { m_serverInstance.Quant = value; }
        }
        public long XRefID
        {
            get { return m_serverComponentDefinition.XRefId; }
            set { m_serverComponentDefinition.XRefId = value; }
        }
    }
}
