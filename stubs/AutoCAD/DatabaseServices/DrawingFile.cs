// Stands in for the CAD host's drawing files: SaveAs and ReadDwgFile over a plain text form of the stand-in's drawing.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public enum SecurityActions
	{
		EncryptData = 0x1,
		SignData = 0x10,
		AddTimeStamp = 0x20,
	}

	public enum SecurityAlgorithm
	{
		Rc4 = 0x6801,
	}

	public partial class SecurityParameters
	{
		/// <summary>
		/// Only the password and flags are kept here; the certificate, time-server, provider,
		/// algorithm and key-length arguments are ignored, where the host uses them to sign or
		/// encrypt the file.
		/// </summary>
		public SecurityParameters(string password, string certSubject, string certIssuer, string certSerialNum, string comment,
			string timeServer, string provider, SecurityActions flags, SecurityAlgorithm algId, int keyLength, int reserved)
		{
			Password = password ?? "";
			Flags = flags;
		}
		public string Password { get; }
		public SecurityActions Flags { get; }
	}

	// The file holds, one a line, tab-separated: the header, layers, text styles, layouts, points
	// and texts (by the name of the block they are in), and the current layer. Only those are
	// kept. A password (EncryptData) is written as a marker: such a file is not read.
	public partial class Database
	{
		const string Header = "CAD-STANDIN-DRAWING 1";
		const string Encrypted = "CAD-STANDIN-DRAWING 1 ENCRYPTED";
		static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

		public void SaveAs(string fileName, SecurityParameters security)
		{
			// Only EncryptData has an effect here; SignData and AddTimeStamp are not acted on,
			// where the host signs and time-stamps the file as asked.
			bool encrypt = security != null && (security.Flags & SecurityActions.EncryptData) != 0 && security.Password.Length > 0;
			StringBuilder sb = new StringBuilder((encrypt ? Encrypted : Header) + "\n");
			foreach (ObjectId id in (LayerTable)LayerTableId.Target)
			{
				LayerTableRecord l = (LayerTableRecord)id.Target;
				sb.AppendFormat(Inv, "LAYER\t{0}\t{1}\t{2}\t{3}\t{4}\n", l.Name, l.IsOff ? 1 : 0, l.IsFrozen ? 1 : 0, l.IsLocked ? 1 : 0, l.Color);
			}
			foreach (ObjectId id in (TextStyleTable)TextStyleTableId.Target)
			{
				TextStyleTableRecord s = (TextStyleTableRecord)id.Target;
				sb.AppendFormat(Inv, "STYLE\t{0}\t{1}\n", s.Name, s.FileName);
			}
			foreach (DBDictionaryEntry e in (DBDictionary)LayoutDictionaryId.Target)
			{
				Layout l = (Layout)e.Value.Target;
				sb.AppendFormat(Inv, "LAYOUT\t{0}\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}\n", l.LayoutName, ((BlockTableRecord)l.BlockTableRecordId.Target).Name,
					l.PlotConfigurationName, l.PlotPaperSize.X, l.PlotPaperSize.Y, (int)l.PlotPaperUnits, (int)l.PlotRotation);
			}
			foreach (ObjectId bid in (BlockTable)BlockTableId.Target)
			{
				BlockTableRecord b = (BlockTableRecord)bid.Target;
				foreach (ObjectId id in b)
				{
					Entity e = (Entity)id.Target;
					DBPoint p = e as DBPoint;
					DBText t = e as DBText;
					if (p != null) sb.AppendFormat(Inv, "POINT\t{0}\t{1}\t{2}\t{3}\t{4}\n", b.Name, e.Layer, p.Position.X, p.Position.Y, p.Position.Z);
					if (t != null) sb.AppendFormat(Inv, "TEXT\t{0}\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}\t{7}\n", b.Name, e.Layer, t.Position.X, t.Position.Y, t.Position.Z, t.Height, t.Rotation, t.TextString.Replace('\t', ' ').Replace('\n', ' '));
				}
			}
			sb.AppendFormat("CLAYER\t{0}\n", ((SymbolTableRecord)Clayer.Target).Name);
			File.WriteAllText(fileName, sb.ToString());
			Filename = fileName;
		}

		// Reads into a database made without a default drawing; a file not written by SaveAs
		// fails with "eBadDwgHeader", an encrypted one with "eSecErrorDecryptingData".
		public void ReadDwgFile(string fileName, FileShare shareMode, bool allowCPConversion, string password)
		{
			// shareMode, allowCPConversion and password are ignored here, so an encrypted file
			// fails even with the right password, which the host would use to open it.
			if (!File.Exists(fileName)) throw new Runtime.Exception(ErrorStatus.FileNotFound, "eFileNotFound");
			string[] lines = File.ReadAllLines(fileName);
			if (lines.Length > 0 && lines[0] == Encrypted) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eSecErrorDecryptingData");
			if (lines.Length == 0 || lines[0] != Header) throw new Runtime.Exception(ErrorStatus.InvalidDwgVersion, "eBadDwgHeader");
			if (!BlockTableId.IsNull) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput");
			BuildDefaultDrawing(false);
			LayerTable layers = (LayerTable)LayerTableId.Target;
			TextStyleTable styles = (TextStyleTable)TextStyleTableId.Target;
			BlockTable blocks = (BlockTable)BlockTableId.Target;
			DBDictionary layouts = (DBDictionary)LayoutDictionaryId.Target;
			for (int i = 1; i < lines.Length; i++)
			{
				string[] f = lines[i].Split('\t');
				switch (f[0])
				{
					case "LAYER":
						ObjectId lid = layers.IdByName(f[1]);
						LayerTableRecord l = lid.IsNull ? new LayerTableRecord { Name = f[1] } : (LayerTableRecord)lid.Target;
						l.IsOff = f[2] == "1"; l.IsFrozen = f[3] == "1"; l.IsLocked = f[4] == "1";
						l.Color = (Colors.Color)System.ComponentModel.TypeDescriptor.GetConverter(typeof(Colors.Color)).ConvertFromInvariantString(f[5]);
						if (lid.IsNull) { l.LinetypeObjectId = ((LinetypeTable)LinetypeTableId.Target).IdByName("Continuous"); layers.Add(l); }
						break;
					case "STYLE":
						if (styles.IdByName(f[1]).IsNull) styles.Add(new TextStyleTableRecord { Name = f[1], FileName = f[2] });
						break;
					case "LAYOUT":
						ObjectId block = blocks.IdByName(f[2]);
						if (block.IsNull) block = blocks.Add(new BlockTableRecord { Name = f[2] });
						layouts.SetAt(f[1], new Layout
						{
							LayoutName = f[1], BlockTableRecordId = block, PlotConfigurationName = f[3],
							PlotPaperSize = new Point2d(double.Parse(f[4], Inv), double.Parse(f[5], Inv)),
							PlotPaperUnits = (PlotPaperUnit)int.Parse(f[6], Inv), PlotRotation = (PlotRotation)int.Parse(f[7], Inv)
						});
						break;
					case "POINT":
					case "TEXT":
						ObjectId space = blocks.IdByName(f[1]);
						if (space.IsNull) space = blocks.Add(new BlockTableRecord { Name = f[1] });
						Point3d at = new Point3d(double.Parse(f[3], Inv), double.Parse(f[4], Inv), double.Parse(f[5], Inv));
						Entity e;
						if (f[0] == "POINT") e = new DBPoint(at);
						else e = new DBText { Position = at, Height = double.Parse(f[6], Inv), Rotation = double.Parse(f[7], Inv), TextString = f[8] };
						e.Layer = f[2];
						((BlockTableRecord)space.Target).AppendEntity(e);
						break;
					case "CLAYER":
						Clayer = layers.IdByName(f[1]);
						break;
				}
			}
			Filename = fileName;
		}
	}
}
