// Stands in for the CAD host's Autodesk.AutoCAD.Colors namespace (entity and layer colours, ACI or true colour).
using System;
using System.ComponentModel;
using System.Globalization;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.Colors
{
	public enum ColorMethod
	{
		ByLayer = 192,
		ByBlock = 193,
		ByColor = 194,
		ByAci = 195,
		/// <summary>
		/// The host's ColorMethod also has ByPen, Foreground, LayerOff and LayerFrozen, which this
		/// stub lacks.
		/// </summary>
		None = 200,
	}

	[TypeConverter(typeof(ColorTextConverter))]
	public sealed partial class Color : DisposableWrapper
	{
		// The first nine index colours; the others get a grey by their index.
		static readonly System.Drawing.Color[] aci = {
			System.Drawing.Color.Black, System.Drawing.Color.Red, System.Drawing.Color.Yellow, System.Drawing.Color.Lime,
			System.Drawing.Color.Cyan, System.Drawing.Color.Blue, System.Drawing.Color.Magenta, System.Drawing.Color.White,
			System.Drawing.Color.Gray, System.Drawing.Color.LightGray };

		public Color() : this(ColorMethod.ByAci, 7, System.Drawing.Color.White) { }
		Color(ColorMethod method, short index, System.Drawing.Color value) { ColorMethod = method; ColorIndex = index; ColorValue = value; }

		public ColorMethod ColorMethod { get; }
		public short ColorIndex { get; }
		public System.Drawing.Color ColorValue { get; }
		public bool IsByLayer { get { return ColorMethod == ColorMethod.ByLayer; } }
		public bool IsByBlock { get { return ColorMethod == ColorMethod.ByBlock; } }
		public bool IsByAci { get { return ColorMethod == ColorMethod.ByAci; } }

		public static Color FromColor(System.Drawing.Color color)
		{
			// A colour equal to one of the first nine index colours comes back ByAci here, while
			// the host's FromColor gives a ByColor true colour for any input.
			for (short i = 1; i < aci.Length; i++)
				if (aci[i].ToArgb() == color.ToArgb()) return new Color(ColorMethod.ByAci, i, aci[i]);
			return new Color(ColorMethod.ByColor, 0, System.Drawing.Color.FromArgb(255, color));
		}

		public static Color FromColorIndex(ColorMethod method, short index)
		{
			if (method == ColorMethod.ByLayer) return new Color(method, 256, System.Drawing.Color.White);
			if (method == ColorMethod.ByBlock) return new Color(method, 0, System.Drawing.Color.White);
			if (index < 0 || index > 256) throw new Runtime.Exception(ErrorStatus.InvalidInput);
			// Indices from 10 up get a grey of the index's own value here, where the host takes
			// ColorValue from its index-colour palette.
			System.Drawing.Color value = index < aci.Length ? aci[index] : System.Drawing.Color.FromArgb(index, index, index);
			return new Color(ColorMethod.ByAci, index, value);
		}

		public override bool Equals(object obj)
		{
			Color c = obj as Color;
			return c != null && c.ColorMethod == ColorMethod && c.ColorIndex == ColorIndex && c.ColorValue.ToArgb() == ColorValue.ToArgb();
		}
		public override int GetHashCode() { return ((int)ColorMethod << 16) ^ ColorIndex ^ ColorValue.ToArgb(); }

		// "BYLAYER", "BYBLOCK", an index 1..255, or "r,g,b" for a true colour.
		public override string ToString()
		{
			switch (ColorMethod)
			{
				case ColorMethod.ByLayer: return "BYLAYER";
				case ColorMethod.ByBlock: return "BYBLOCK";
				case ColorMethod.ByColor: return string.Format(CultureInfo.InvariantCulture, "{0},{1},{2}", ColorValue.R, ColorValue.G, ColorValue.B);
				default: return ColorIndex.ToString(CultureInfo.InvariantCulture);
			}
		}

		internal static Color Parse(string text)
		{
			string t = text.Trim();
			if (string.Equals(t, "BYLAYER", StringComparison.OrdinalIgnoreCase)) return FromColorIndex(ColorMethod.ByLayer, 256);
			if (string.Equals(t, "BYBLOCK", StringComparison.OrdinalIgnoreCase)) return FromColorIndex(ColorMethod.ByBlock, 0);
			string[] rgb = t.Split(',');
			if (rgb.Length == 3)
				return new Color(ColorMethod.ByColor, 0, System.Drawing.Color.FromArgb(int.Parse(rgb[0], CultureInfo.InvariantCulture),
					int.Parse(rgb[1], CultureInfo.InvariantCulture), int.Parse(rgb[2], CultureInfo.InvariantCulture)));
			return FromColorIndex(ColorMethod.ByAci, short.Parse(t, CultureInfo.InvariantCulture));
		}
	}

	internal partial class ColorTextConverter : TypeConverter
	{
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) { return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType); }
		public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType) { return destinationType == typeof(string) || base.CanConvertTo(context, destinationType); }
		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			string s = value as string;
			if (s != null) return Color.Parse(s);
			return base.ConvertFrom(context, culture, value);
		}
		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
		{
			if (destinationType == typeof(string) && value is Color) return value.ToString();
			return base.ConvertTo(context, culture, value, destinationType);
		}
	}
}
