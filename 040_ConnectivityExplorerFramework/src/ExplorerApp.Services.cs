using System;
using System.Collections;
using System.Windows.Forms;
using System.Web.Services.Protocols;

namespace Connectivity.Explorer.Framework
{
	public static partial class ExplorerApp
	{
		private static ExplorerMainApplication m_application;
		private static PropertyManager m_propertyManager;
		private static Connectivity.Explorer.Framework.ShortcutMgr.ShortcutManager m_shortcutMgr;
		private static ImageManager m_imageManager;

		/// <summary>The explorer's main application: its window, object types and events.</summary>
		public static ExplorerMainApplication Application
		{
			get
			{
				if (m_application == null)
					m_application = new ExplorerMainApplication();
				return m_application;
			}
		}

		public static PropertyManager PropertyManager
		{
			get
			{
				if (m_propertyManager == null)
					m_propertyManager = new PropertyManager();
				return m_propertyManager;
			}
		}

		public static Connectivity.Explorer.Framework.ShortcutMgr.ShortcutManager ShortcutMgr
		{
			get
			{
				if (m_shortcutMgr == null)
					m_shortcutMgr = new Connectivity.Explorer.Framework.ShortcutMgr.ShortcutManager();
				return m_shortcutMgr;
			}
		}

		public static ImageManager ImageManager
		{
			get
			{
				if (m_imageManager == null)
					m_imageManager = new ImageManager();
				return m_imageManager;
			}
		}

		public static ExceptionParser ExceptionParser
		{
			get { return ExceptionParser.Instance; }
		}
	}

	/// <summary>
	/// The object types known to the explorer, by the type of their objects. An object whose
	/// type has no entry is looked up under its base types and interfaces.
	/// </summary>
	public class ExplorerTypeManager
	{
		private readonly Hashtable m_types = new Hashtable();
		private readonly ArrayList m_order = new ArrayList();

		public IExplorerObjectType this[Type type]
		{
			get
			{
				if (type == null)
					return null;
				IExplorerObjectType found = m_types[type] as IExplorerObjectType;
				if (found != null)
					return found;
				foreach (IExplorerObjectType objectType in m_order)
				{
					if (objectType.Type != null && objectType.Type.IsAssignableFrom(type))
						return objectType;
				}
				return null;
			}
		}

		public void Add(IExplorerObjectType objectType)
		{
			if (!m_types.Contains(objectType.Type))
				m_order.Add(objectType);
			else
				m_order[m_order.IndexOf(m_types[objectType.Type])] = objectType;
			m_types[objectType.Type] = objectType;
		}

		public ICollection Types
		{
			get { return ArrayList.ReadOnly(m_order); }
		}
	}

	/// <summary>
	/// Reads the error code and message of a server fault: the server sends the code as the
	/// fault's message and the details as the fault's detail element.
	/// </summary>
	public class ExceptionParser
	{
		private static readonly ExceptionParser m_instance = new ExceptionParser();

		public static ExceptionParser Instance
		{
			get { return m_instance; }
		}

		public string GetErrorCode(Exception ex)
		{
			SoapException soap = ex as SoapException;
			if (soap == null)
				return string.Empty;
			string code = soap.Message == null ? string.Empty : soap.Message.Trim();
			foreach (char c in code)
			{
				if (!char.IsDigit(c))
					return string.Empty;
			}
			return code;
		}

		public string GetMessage(Exception ex)
		{
			string code = GetErrorCode(ex);
			if (code.Length == 0)
				return ex.Message;
			SoapException soap = (SoapException)ex;
			// The detail holds the code, a message id (ticks) and the fault's parameters: the parameters are shown.
			ArrayList values = new ArrayList();
			if (soap.Detail != null)
				foreach (System.Xml.XmlNode param in soap.Detail.SelectNodes(".//*[local-name()='param']"))
					values.Add(param.InnerText.Trim());
			string detail = string.Join(", ", (string[])values.ToArray(typeof(string)));
			return detail.Length == 0 ? "Error " + code : "Error " + code + ": " + detail;
		}
	}

	/// <summary>Image lists by name; "stock16x16" holds the framework's 16x16 images.</summary>
	public class ImageManager
	{
		private readonly Hashtable m_lists = new Hashtable();
		private readonly Hashtable m_stockIndexes = new Hashtable();

		/// <summary>The index of image in the "stock16x16" list; the image is added on first use.</summary>
		public int GetStockIndex(System.Drawing.Image image)
		{
			ImageList list = GetImageList("stock16x16");
			object index = m_stockIndexes[image];
			if (index == null)
			{
				list.Images.Add(image);
				index = list.Images.Count - 1;
				m_stockIndexes[image] = index;
			}
			return (int)index;
		}

		public ImageList GetImageList(string name)
		{
			ImageList list = m_lists[name] as ImageList;
			if (list == null)
			{
				list = new ImageList();
				list.ImageSize = new System.Drawing.Size(16, 16);
				list.ColorDepth = ColorDepth.Depth32Bit;
				if (name == "stock16x16")
					FrameworkImages.FillList(list);
				m_lists[name] = list;
			}
			return list;
		}
	}
}
