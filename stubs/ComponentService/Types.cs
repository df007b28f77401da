// Stands in for the component server's message types (SOAP names as the component client reads them).
using System;
using System.Xml.Serialization;

namespace ComponentService
{
	/// <summary>
	/// Plain data classes that the XML serializer maps to the component server's messages. Fields
	/// marked XmlAttribute become attributes, while arrays and object-typed values become child
	/// elements. Every class is placed in the ComponentService.Ns namespace, and CompBOMViewOptions
	/// is a flags enum whose values combine.
	/// </summary>
	public enum ComponentTyp { Unknown, Part, Assembly, Virtual, Standard }

	[Flags]
	public enum CompBOMViewOptions { kInclAllChildren = 1, kForWhereUsed = 2, EBOMView = 4, cvoLDefinition = 8, cvoLUnderOccurrences = 16 }

	public enum ComponentAssociationRelationEnum { AssociatedComponent, AssumingComponent, Both }

	public enum PropertySearchType { SingleProperty, AllProperties, AllPropertiesAndContent }

	[XmlType(Namespace = ComponentService.Ns)]
	public class Comp
	{
		[XmlAttribute] public long Id;
		[XmlAttribute] public long FileId;
		[XmlAttribute] public string Name;
		[XmlAttribute] public string UID;
		[XmlAttribute] public string BaseUofM;
		[XmlAttribute] public string BOMStruct;
		[XmlAttribute] public ComponentTyp Typ;
	}

	[XmlType(Namespace = ComponentService.Ns)]
	public class CompInst
	{
		[XmlAttribute] public long CompInstId;
		[XmlAttribute] public long ParCompId;
		[XmlAttribute] public long ParEquivCompId;
		[XmlAttribute] public long CldCompId;
		[XmlAttribute] public double Usage;
	}

	[XmlType(Namespace = ComponentService.Ns)]
	public class CompBOM
	{
		public Comp[] CompArray;
		public CompInst[] InstArray;
		public long[] RootCompIdArray;
	}

	[XmlType(Namespace = ComponentService.Ns)]
	public class CompFilePath
	{
		[XmlAttribute] public long FileId;
		[XmlAttribute] public string Path;
	}

	[XmlType(Namespace = ComponentService.Ns)]
	public class CompFilePathArray
	{
		public CompFilePath[] CompFilePaths;
	}

	[XmlType(Namespace = ComponentService.Ns)]
	public class Folder
	{
		[XmlAttribute] public long Id;
		[XmlAttribute] public long ParId;
		[XmlAttribute] public string Name;
		[XmlAttribute] public string FullName;
		[XmlAttribute] public DateTime CreateDate;
		[XmlAttribute] public long CreateUserId;
		[XmlAttribute] public bool IsAct;
		[XmlAttribute] public bool IsLib;
		[XmlAttribute] public string CreateUserName;
		[XmlAttribute] public int NumClds;
		[XmlAttribute] public string FullUncName;
		[XmlAttribute] public bool Cloaked;
	}

	[XmlType(Namespace = ComponentService.Ns)]
	public class PropDef
	{
		[XmlAttribute] public long Id;
		[XmlAttribute] public string PropId;
		[XmlAttribute] public string SetId;
		[XmlAttribute] public string DispName;
		[XmlAttribute] public string SysName;
		[XmlAttribute] public string Typ;
		[XmlAttribute] public bool IsAct;
		public object DfltVal;
		[XmlAttribute] public long UsageCount;
		public object[] ValArray;
	}

	[XmlType(Namespace = ComponentService.Ns)]
	public class PropInst
	{
		[XmlAttribute] public long EntityId;
		[XmlAttribute] public long PropDefId;
		public object Val;
		[XmlAttribute] public string ValTyp;
	}

	[XmlType(Namespace = ComponentService.Ns)]
	public class SrchCond
	{
		[XmlAttribute] public long PropDefId;
		[XmlAttribute] public string PropId;
		[XmlAttribute] public string PropSetId;
		[XmlAttribute] public PropertySearchType PropTyp;
		[XmlAttribute] public long SrchOper;
		[XmlAttribute] public string SrchTxt;
		[XmlAttribute] public string ValTyp;
	}
}
