// Stands in for the CAD host's database enumerations (line weights, units, DXF codes) and unit conversion.
using System;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public enum LineWeight
	{
		ByLineWeightDefault = -3,
		ByBlock = -2,
		ByLayer = -1,
		LineWeight000 = 0,
		LineWeight005 = 5,
		LineWeight009 = 9,
		LineWeight013 = 13,
		LineWeight015 = 15,
		LineWeight018 = 18,
		LineWeight020 = 20,
		LineWeight025 = 25,
		LineWeight030 = 30,
		LineWeight035 = 35,
		LineWeight040 = 40,
		LineWeight050 = 50,
		LineWeight053 = 53,
		LineWeight060 = 60,
		LineWeight070 = 70,
		LineWeight080 = 80,
		LineWeight090 = 90,
		LineWeight100 = 100,
		LineWeight106 = 106,
		LineWeight120 = 120,
		LineWeight140 = 140,
		LineWeight158 = 158,
		LineWeight200 = 200,
		LineWeight211 = 211,
	}

	/// <summary>
	/// Only some of the host's unit values exist here; the host's enumeration also has others, such
	/// as microinches and mils (8 and 9).
	/// </summary>
	public enum UnitsValue
	{
		Undefined = 0,
		Inches = 1,
		Feet = 2,
		Miles = 3,
		Millimeters = 4,
		Centimeters = 5,
		Meters = 6,
		Kilometers = 7,
		Yards = 10,
	}

	/// <summary>
	/// The host defines many more group codes; this stub has only these three.
	/// </summary>
	public enum DxfCode
	{
		Start = 0,
		Text = 1,
		LayerName = 8,
	}

	public enum FindFileHint
	{
		Default = 0,
		FontFile = 1,
		XRefDrawing = 11,
		UnderlayFile = 17,
	}

	public partial struct TypedValue
	{
		public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
		public short TypeCode { get; }
		public object Value { get; }
	}

	public static partial class UnitsConverter
	{
		// Length of one unit in millimetres; Undefined converts as 1:1.
		static double Millimetres(UnitsValue u)
		{
			switch (u)
			{
				case UnitsValue.Inches: return 25.4;
				case UnitsValue.Feet: return 304.8;
				case UnitsValue.Miles: return 1609344.0;
				case UnitsValue.Millimeters: return 1.0;
				case UnitsValue.Centimeters: return 10.0;
				case UnitsValue.Meters: return 1000.0;
				case UnitsValue.Kilometers: return 1000000.0;
				case UnitsValue.Yards: return 914.4;
				default: return 0.0;
			}
		}

		public static double GetConversionFactor(UnitsValue from, UnitsValue to)
		{
			double f = Millimetres(from), t = Millimetres(to);
			if (f == 0.0 || t == 0.0) return 1.0;
			return f / t;
		}
	}
}
