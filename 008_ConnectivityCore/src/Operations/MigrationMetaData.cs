/*
 * XmlSerializer mapping for the migrations file: a Migrations root holding Section elements, each
 * with a Description attribute and Migration elements, which MigrationFactory walks.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Collections;

using Connectivity.Core.Objects;
using Connectivity.Core.Exceptions;
using Connectivity.Core.DataAccess;

namespace Connectivity.Core.Operations
{
	#region "XML Declarations"
	
	[XmlRoot("Migrations",Namespace="http://schemas.autodesk.com/msd/plm/Migration/2005-05-26")]
	public class Migrations
	{
		/// <summary>
		/// Type tells the serializer what to put in the untyped ArrayList. The items appear
		/// directly under the parent, with no wrapper element.
		/// </summary>
		[XmlElement(ElementName="Section", Type=typeof(Section))]
		public ArrayList Sections;
	}
	public class Section
	{
		[XmlAttribute]
		public string Description;

		[XmlElement(ElementName="Migration", Type=typeof(Migration))]
		public ArrayList Migrations;
	}
	#endregion	
}
