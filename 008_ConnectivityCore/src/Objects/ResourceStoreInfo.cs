/*
 * Carries a vault's identifying Guid as a serializable object. XmlSerializer writes it as a
 * ResourceStoreInfo root in a fixed namespace, holding one VaultGuid element.
 */
using System;
using System.Xml.Serialization;

namespace Connectivity.Core.Objects
{
		[Serializable, XmlRoot("ResourceStoreInfo",
		 Namespace = @"http://schemas.vendor.example/msd/edm/esourceStoreInfo/2006-09-21")]
	public class ResourceStoreInfo 
	{
		private Guid m_vaultGuid;
        
        // Identify the vault, with this guid. 
		[XmlElement("VaultGuid")]
		public Guid VaultGuid
		{
			get {return m_vaultGuid;}
			set {m_vaultGuid = value;}
		}
	}
}
