using System;
using System.Runtime.InteropServices;

namespace Connectivity.Indexing
{
	#region interface **** FileProperties *****

	/// <summary>
	/// Lists file properties
	/// </summary>
	[GuidAttribute("8BEFED5E-3CC9-445f-B13D-FA7993844E85")]
	public interface IFileProperties 
	{
		/// <summary>
		/// Creates a new IFileProperty object
		/// </summary>
		/// <returns>IFileProperty object</returns>
		IFileProperty Add();

		/// <summary>
		/// Remove one or more properties from the property list
		/// </summary>
		/// <param name="fileProperty">A property to remove</param>
		bool Remove(IFileProperty fileProperty);
	}

	#endregion

	#region interface **** IFileProperty *****

	/// <summary>
	/// Describes one index property: where it comes from (property set plus ID), how it appears
	/// (friendly and column name), its data type and length, and three indexing switches.
	/// </summary>
	[GuidAttribute("BFC8A9D1-5787-4faf-8876-9EAA2B893934")]
	public interface IFileProperty
	{
		/// <summary>
		/// A GUID form of the property set ID property set for this property
		/// </summary>
		string PropertySetID
		{get; set;}

		/// <summary>
		/// A GUID form of the property ID
		/// </summary>
		string PropertyID
		{get; set;}

		/// <summary>
		/// A property value
		/// </summary>
		IPropertyData Data
		{get; set;}

		/// <summary>
		/// Friendly name of this property
		/// </summary>
		string FriendlyName
		{get; set;}

		/// <summary>
		/// Column name under which this property will appear in the index engine
		/// </summary>
		string ColumnName
		{get; set;}

		/// <summary>
		/// A data type of this property
		/// </summary>
		string DataType
		{get; set;}

		/// <summary>
		/// Length of property value in an index
		/// </summary>
		long DataLength
		{get; set;}

		/// <summary>
		/// Set this property to be retrieved from doc and indexed using IFilter
		/// </summary>
		bool IncludeInDoc
		{get; set;}

		/// <summary>
		/// Set this property to be searchable and sortable using DataStore
		/// </summary>
		bool SearchSort
		{get; set;}

		/// <summary>
		/// Set this property to be an indexed column
		/// </summary>
		bool IndexField
		{get; set;}
	}

	#endregion

	#region interface **** IPropertyData ****
	/// <summary>
	/// A typed value container. Each ValueXXX setter also sets Type, so callers should read through
	/// the getter that matches Type or use GetValueAsObject.
	/// </summary>
	[GuidAttribute("5FD0E0A8-8D26-42f9-9FA3-3421582D67BC")]
	public interface IPropertyData
	{
		PropVariantTypes Type
		{get;}

		/// <summary>
		/// Returns the raw stored object without casting. This is the way to read a value when its
		/// Type is not known in advance.
		/// </summary>
		object GetValueAsObject
		{get;}

		/// <summary>
		/// Reading a ValueXXX whose type does not match Type is not supported; the implementation
		/// throws InvalidCastException.
		/// </summary>
		sbyte ValueI1
		{get; set;}
 
		byte ValueUI1
		{get; set;}

		short ValueI2
		{get; set;}

		ushort ValueUI2
		{get; set;}

		int ValueI4
		{get; set;}

		int ValueINT
		{get; set;}

		uint ValueUI4
		{get; set;}

		long ValueI8
		{get; set;}

		ulong ValueUI8
		{get; set;}

		float ValueR4
		{get; set;}

		double ValueR8
		{get; set;}

		string ValueBSTR
		{get; set;}

		bool ValueBOOL
		{get; set;}

		DateTime ValueFILETIME
		{get; set;}

		string ValueLPSTR
		{get; set;}

		string ValueLPWSTR
		{get; set;}

		string ValueCLSID
		{get; set;}

		/// <summary>
		/// The byte array properties keep their own copy of the bytes, so later changes to the
		/// caller's array do not affect the stored value.
		/// </summary>
		byte []ValueCF
		{get; set;}

		byte []ValueBLOB
		{get; set;}

		byte []ValueBLOBOBJECT
		{get; set;}
	}

	#endregion
}
