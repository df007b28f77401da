using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using Connectivity.Core;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;
using System.Xml;
using System.Xml.Schema;
using System.Text;
using System.IO;
using System.Web.SessionState;
using System.Web.Security;
using System.Web.Configuration;

namespace Connectivity.Web.Services
{
	/// <summary>
    /// User selects an object from the List View and the client calls this page with the following query string values:
    /// ObjectID: The Autodesk Entity ID(s) (can be multiple seperated by commas (no spaces))
    /// ObjectType: The "shorthand" file class name from the version file class.
    /// Command: [Optional] A small amount of text that the partner company defines and uses internally to 
    /// map to further processes.
    /// Vault: The vault name.
    /// These data are then sent back to the client as a downloadable XML file with the .acr extension.
    /// This file is then handled by external applications via a pre-defined schema for file format data definition.
	/// </summary>
    public class EntityDataCommandRequest : System.Web.UI.Page
    {
        private const string XML_VERSION = @"1.0";
        private const string XML_ENCODING = @"utf-8";
        private const string DOCUMENT_NODE_NAME = "ADM";
        private const string SCHEMA = "http://schemas.autodesk.com/msd/plm/ExplorerAutomation/2004-11-01";
        private const string SERVER_NODE_NAME = "Server";
        private const string VAULT_NODE_NAME = "Vault";
        private const string VAULT_REQUEST_NAME = "Vault";
        private const string OPERATIONS_NODE_NAME = "Operations";
        private const string OPERATION_NODE_NAME = "Operation";
        private const string OBJECT_TYPE_ATTR_NAME = "ObjectType";
        private const string OBJECT_TYPE_REQUEST_NAME = "ObjectType";
        private const string OBJECT_ID_NODE_NAME = "ObjectID";
        private const string OBJECT_ID_REQUEST_NAME = "ObjectID";
        private const string COMMAND_NODE_NAME = "Command";
        private const string COMMAND_REQUEST_NAME = "Command";
        private const string kResponseFileExt = "acr"; 


        #region Handler
        private void Page_Load(object sender, System.EventArgs e)
        {
            //  so we can create an XML-based document, we create an xml document to be returned.
            //  we don't want to return this document canned in case it is tampered with on the 
            //  client site.
            XmlDocument oXmlDoc = new XmlDocument();
            try
            {
                XmlDeclaration xmldecl;
                xmldecl = oXmlDoc.CreateXmlDeclaration(XML_VERSION, XML_ENCODING, null);
                oXmlDoc.AppendChild(xmldecl);

                XmlElement ADMnode = oXmlDoc.CreateElement(DOCUMENT_NODE_NAME, SCHEMA);
                oXmlDoc.AppendChild(ADMnode);

                XmlNode serverNode = oXmlDoc.CreateElement(SERVER_NODE_NAME, SCHEMA);
                string authority = string.Empty;

                // point vault host name on https if it is used.
                if (Request.Url.Scheme == Uri.UriSchemeHttps)
                {
                    authority = "https://";
                }

                authority += Request.Url.Authority; // Authority is the <host>:<port> part of the URI.

                serverNode.InnerText = authority;
                ADMnode.AppendChild(serverNode);

                XmlNode vaultNode = oXmlDoc.CreateElement(VAULT_NODE_NAME, SCHEMA);
                // A missing Vault parameter returns null, and setting InnerText to null leaves the
                // element empty.
                vaultNode.InnerText = Request.QueryString[VAULT_REQUEST_NAME];
                ADMnode.AppendChild(vaultNode);

                XmlNode operationsNode = oXmlDoc.CreateElement(OPERATIONS_NODE_NAME, SCHEMA);
                ADMnode.AppendChild(operationsNode);

                XmlNode operationNode = oXmlDoc.CreateElement(OPERATION_NODE_NAME, SCHEMA);
                operationsNode.AppendChild(operationNode);

                // The ObjectType attribute is created with no namespace, unlike the elements,
                // which are created in SCHEMA.
                XmlAttribute operationNodeAttrType = oXmlDoc.CreateAttribute(OBJECT_TYPE_ATTR_NAME);
                operationNodeAttrType.Value = Request.QueryString[OBJECT_TYPE_REQUEST_NAME];
                operationNode.Attributes.Append(operationNodeAttrType);

                XmlNode oIDnode = oXmlDoc.CreateElement(OBJECT_ID_NODE_NAME, SCHEMA);
                // Multiple IDs pass through as the raw comma-separated text. They are never split
                // or validated.
                oIDnode.InnerText = Request.QueryString[OBJECT_ID_REQUEST_NAME];
                operationNode.AppendChild(oIDnode);

                // add command node. only add it if it contains a value.
                if (Request.QueryString[COMMAND_REQUEST_NAME] != null)
                {
                    XmlNode oCMDnode = oXmlDoc.CreateElement(COMMAND_NODE_NAME, SCHEMA);
                    oCMDnode.InnerText = Request.QueryString[COMMAND_REQUEST_NAME];
                    operationNode.AppendChild(oCMDnode);
                }
            }
            catch (Exception)
            {
                // clean out any data if an exception
                // is thrown: we don't want to send any
                // stale data to the client in this case.
                oXmlDoc = new XmlDocument();
            }


            //  put the xml into a string var
            StringBuilder sb = new StringBuilder();
            StringWriter sw = new StringWriter(sb);
            // Indented output is for readability only. The XmlTextWriter is never flushed or
            // closed before sb is read.
            XmlTextWriter xWriter = new XmlTextWriter(sw);
            xWriter.Formatting = Formatting.Indented;
            oXmlDoc.WriteTo(xWriter);


            // write headers to return a downloadable file that does not exist on the server.
            Response.ClearHeaders();
            Response.ContentType = "application/acr";
            Response.AppendHeader("content-disposition", "attachment;filename=EntityDataCommandRequest.acr");
            Response.Write(sb.ToString());
        }
        #endregion

        #region Web Form Designer generated code
        /// <summary>
        /// Load must be wired before base.OnInit runs, or Page_Load would never be called.
        /// </summary>
        override protected void OnInit(EventArgs e)
        {
            InitializeComponent();
            base.OnInit(e);
        }
        
        private void InitializeComponent()
        {    
            this.Load += new System.EventHandler(this.Page_Load);
        }
        #endregion
    }
}
