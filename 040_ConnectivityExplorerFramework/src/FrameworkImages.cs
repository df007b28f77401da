using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace Connectivity.Explorer.Framework
{
	/// <summary>
	/// The framework's 16x16 images, drawn on first use (a coloured tile with a glyph). Their
	/// indexes are their places in ExplorerApp.ImageManager's "stock16x16" list.
	/// </summary>
	public static class FrameworkImages
	{
		public enum ImageIds16
		{
			Asterisk,
			Attachment,
			Component_Missing_16,
			DwfPublish,
			DwfSkip,
			DwfStatusOff,
			DwfStatusOn,
			PartOfReference,
			Question,
			Substitute
		}

		private static readonly Hashtable m_images = new Hashtable();

		public static Image GetImage(ImageIds16 id)
		{
			Image image = m_images[id] as Image;
			if (image == null)
			{
				switch (id)
				{
					case ImageIds16.Asterisk: image = Draw(Color.Goldenrod, "*"); break;
					case ImageIds16.Attachment: image = Draw(Color.SlateGray, "@"); break;
					case ImageIds16.Component_Missing_16: image = Draw(Color.Firebrick, "x"); break;
					case ImageIds16.DwfPublish: image = Draw(Color.SeaGreen, "D"); break;
					case ImageIds16.DwfSkip: image = Draw(Color.Gray, "-"); break;
					case ImageIds16.DwfStatusOff: image = Draw(Color.Silver, "d"); break;
					case ImageIds16.DwfStatusOn: image = Draw(Color.MediumSeaGreen, "d"); break;
					case ImageIds16.PartOfReference: image = Draw(Color.SteelBlue, "r"); break;
					case ImageIds16.Question: image = Draw(Color.DarkOrange, "?"); break;
					default: image = Draw(Color.MediumPurple, "s"); break;
				}
				m_images[id] = image;
			}
			return image;
		}

		public static int GetImageIndex(ImageIds16 id)
		{
			return (int)id;
		}

		internal static void FillList(ImageList list)
		{
			foreach (ImageIds16 id in Enum.GetValues(typeof(ImageIds16)))
				list.Images.Add(GetImage(id));
		}

		/// <summary>A 16x16 tile of the given colour with a one-character glyph.</summary>
		public static Bitmap Draw(Color color, string glyph)
		{
			Bitmap bitmap = new Bitmap(16, 16);
			using (Graphics g = Graphics.FromImage(bitmap))
			using (Brush brush = new SolidBrush(color))
			using (Font font = new Font(FontFamily.GenericSansSerif, 8f, FontStyle.Bold, GraphicsUnit.Pixel))
			{
				g.Clear(Color.Transparent);
				g.FillRectangle(brush, 1, 1, 14, 14);
				g.DrawRectangle(Pens.DimGray, 1, 1, 13, 13);
				StringFormat format = new StringFormat();
				format.Alignment = StringAlignment.Center;
				format.LineAlignment = StringAlignment.Center;
				g.DrawString(glyph, font, Brushes.White, new RectangleF(0, 0, 16, 16), format);
			}
			return bitmap;
		}
	}

	/// <summary>A folder for per-user files of the explorer (grid layouts, template lists).</summary>
	public static class HistoryDecorator
	{
		public static string StorageRoot
		{
			get
			{
				string root = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Connectivity", "Explorer");
				System.IO.Directory.CreateDirectory(root);
				return root;
			}
		}
	}

	/// <summary>Reads objects saved as XML.</summary>
	public static class XmlPersister
	{
		/// <summary>The object of the given type read from path, or null when the file is missing or unreadable.</summary>
		public static object Acquire(Type type, string path)
		{
			if (!System.IO.File.Exists(path))
				return null;
			try
			{
				using (System.IO.Stream stream = System.IO.File.OpenRead(path))
					return new System.Xml.Serialization.XmlSerializer(type).Deserialize(stream);
			}
			catch (InvalidOperationException)
			{
				return null;
			}
		}

		public static void Persist(object value, string path)
		{
			using (System.IO.Stream stream = System.IO.File.Create(path))
				new System.Xml.Serialization.XmlSerializer(value.GetType()).Serialize(stream, value);
		}
	}
}
