/*
 * Draws each 16x16 image on its first request and caches it by id, so later requests for that id
 * return the same Image object. GetImageIndex hands that image to the explorer's image manager and
 * returns its index in the stock list.
 */
using System.Collections;
using System.Drawing;
using Connectivity.Explorer.Framework;

namespace Connectivity.Application.VaultBase
{
	/// <summary>The vault client's 16x16 images, indexed in the explorer's stock list.</summary>
	public static class VaultImages
	{
		public enum ImageIds16
		{
			CheckBoxChecked,
			CheckBoxUnChecked,
			Component_16,
			Dotnet,
			EmptyStructure,
			FileBom,
			NewComponent
		}

		private static readonly Hashtable m_images = new Hashtable();

		public static Image GetImage(ImageIds16 id)
		{
			// An id not yet cached gives null, which starts the draw below.
			Image image = m_images[id] as Image;
			if (image == null)
			{
				switch (id)
				{
					case ImageIds16.CheckBoxChecked: image = FrameworkImages.Draw(Color.SeaGreen, "v"); break;
					case ImageIds16.CheckBoxUnChecked: image = FrameworkImages.Draw(Color.Silver, " "); break;
					case ImageIds16.Component_16: image = FrameworkImages.Draw(Color.CadetBlue, "C"); break;
					case ImageIds16.Dotnet: image = FrameworkImages.Draw(Color.SlateBlue, "c"); break;
					case ImageIds16.EmptyStructure: image = FrameworkImages.Draw(Color.LightGray, "0"); break;
					case ImageIds16.FileBom: image = FrameworkImages.Draw(Color.Teal, "B"); break;
					// Covers NewComponent and any other value cast to the enum.
					default: image = FrameworkImages.Draw(Color.DarkCyan, "+"); break;
				}
				m_images[id] = image;
			}
			return image;
		}

		public static int GetImageIndex(ImageIds16 id)
		{
			return ExplorerApp.ImageManager.GetStockIndex(GetImage(id));
		}
	}
}
