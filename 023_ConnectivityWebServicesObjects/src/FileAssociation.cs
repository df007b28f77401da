/*
 * Converts file associations between server-side objects and a form that can be serialized to XML
 * for client/server communication. Set copies one server association into this class, wrapping its
 * parent and child files in File objects and mapping its type onto the local enum. SetArray does
 * the same for each entry of an ArrayList. ToArray goes the other way, splitting an array of these
 * objects into server Dependency and Attachment arrays by type. Empty input yields null arrays
 * rather than zero-length ones.
 */
using System;
using Connectivity.Core.Objects;
using System.Xml.Serialization;
using Srv = Connectivity.Document.Objects;
using Connectivity.Document.Objects;

namespace Connectivity.Web.Services.Objects
{
    ///<summary>
    /// Represents a FileAssociation for the Client/Server Communication.
    ///</summary>
    [XmlType("FileAssoc")]
    public class FileAssociation
    {
        /// <summary>
        /// Defines the enumeration for the type of the FileAssociation: Dependency or Attachment.
        /// </summary>
        public enum AssociationType
        {
            Dependency,
            Attachment
        }

        /// <summary>
        /// Association id; ToArray passes it as the first constructor argument of the server
        /// Attachment or Dependency it builds.
        /// </summary>
        [XmlAttribute(AttributeName = "Id")]
        public long m_id;

        /// <summary>
        /// ToArray reads m_parent.m_id and m_child.m_id, so both files must be set before that
        /// call.
        /// </summary>
        [XmlElement(ElementName = "ParFile")]
        public File m_parent;

        [XmlElement(ElementName = "CldFile")]
        public File m_child;

        [XmlAttribute(AttributeName = "Typ")]
        public AssociationType m_associationType;

        [XmlAttribute(AttributeName = "Source")]
        public string m_source = "";

        ///<summary>
        /// Constructor.
        ///</summary>
        public FileAssociation()
        {
        }

        ///<summary>
        /// Constructor.
        ///</summary>
        ///<param name="srvSideFileAssociation">Gets the server-side FileAssociation.</param>
        public FileAssociation(Srv.FileAssociation srvSideFileAssociation)
        {
            Set(srvSideFileAssociation);
        }

        ///<summary>
        /// Sets the Server-side FileAssociation-Obj
        ///</summary>
        ///<param name="srvSideFileAssociation">Server-side FileAssociation-Obj</param>
        public void Set(Srv.FileAssociation srvSideFileAssociation)
        {
            m_id = srvSideFileAssociation.AssociationId;
            m_parent = new File(srvSideFileAssociation.ParentFile);
            m_child = new File(srvSideFileAssociation.ChildFile);
            // If the server type matches neither case, m_associationType keeps its current value,
            // which is Dependency (value 0) for a newly constructed object.
            switch (srvSideFileAssociation.AssociationType)
            {
                case AssociationTypeEnum.Dependency: 
                    m_associationType = AssociationType.Dependency;
                    break;
                case AssociationTypeEnum.Attachment: 
                    m_associationType = AssociationType.Attachment;
                    break;
            }
            // The "" initializer only holds for objects built with the parameterless constructor;
            // Set replaces it with the server value as is.
            m_source = srvSideFileAssociation.Source;            
        }

        ///<summary>
        /// Sets the Server-side FileAssociation-Array.
        ///</summary>
        ///<param name="fileAssocationArr">Server-side FileAssociation-Array.</param>
        ///<param name="fileAssociationArrList">Server-side ArrayList with FileAssociation-Objects.</param>
        public static void SetArray(out FileAssociation[] fileAssocationArr, System.Collections.ArrayList fileAssociationArrList)
        {
            // The out array stays null when the list is empty, so callers must check for null, not
            // for a length of zero.
            fileAssocationArr = null;

            // ArrayList.ToArray(Type) throws InvalidCastException if any element is not a
            // server-side FileAssociation.
            Srv.FileAssociation[] regularfileAssociationArr = (Srv.FileAssociation[])fileAssociationArrList.ToArray(typeof(Srv.FileAssociation));

            if (regularfileAssociationArr.Length > 0)
            {
                fileAssocationArr = new FileAssociation[regularfileAssociationArr.Length];

                for (int i = 0; i < regularfileAssociationArr.Length; i++)
                {
                    fileAssocationArr[i] = new FileAssociation(regularfileAssociationArr[i]);
                }
            }
        }
        
        public static void ToArray(FileAssociation[] webfas, ref Srv.Dependency[] svrDeps, ref Connectivity.Core.Objects.Attachment[] svrAtchs)
        {
            // Both ref arrays are reset first, so arrays the caller passed in never survive; a
            // type with no entries comes back as null.
            svrDeps = null;
            svrAtchs = null;

            if (webfas != null && webfas.Length > 0)
            {
                System.Collections.ArrayList depsList = new System.Collections.ArrayList();
                System.Collections.ArrayList atchsList = new System.Collections.ArrayList();

                for (int i = 0; i < webfas.Length; i++)
                {
                    switch (webfas[i].m_associationType)
                    {
                        case AssociationType.Attachment:
                            // Only the association id and the parent and child file ids come from
                            // this object; the other constructor arguments are fixed values.
                            atchsList.Add(new Connectivity.Core.Objects.Attachment(webfas[i].m_id, DateTime.MinValue, 0, string.Empty, webfas[i].m_parent.m_id, webfas[i].m_child.m_id, true, true));
                            break;
                        case AssociationType.Dependency:
                            depsList.Add(new Srv.Dependency(webfas[i].m_id, DateTime.MinValue, 0, string.Empty, webfas[i].m_parent.m_id, webfas[i].m_child.m_id, true, ""));
                            break;
                    }
                }

                // Each output array is allocated only when its list has entries: for example,
                // three dependencies and no attachments give svrDeps of length 3 and leave
                // svrAtchs null.
                if (atchsList.Count > 0)
                {
                    svrAtchs = new Connectivity.Core.Objects.Attachment[atchsList.Count];
                    for (int i = 0; i < atchsList.Count; i++)
                    {
                        svrAtchs[i] = (Connectivity.Core.Objects.Attachment)atchsList[i];
                    }
                }
                if (depsList.Count > 0)
                {
                    svrDeps = new Srv.Dependency[depsList.Count];
                    for (int i = 0; i < depsList.Count; i++)
                    {
                        svrDeps[i] = (Srv.Dependency)depsList[i];
                    }
                }
            }
        }
    }
}
