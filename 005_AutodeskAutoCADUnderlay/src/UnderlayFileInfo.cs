/*
 * Holds an underlay file's full path and a key, plus an incoming path that callers may set.
 * RelPath builds a path to the file relative to the active drawing's file by comparing directory
 * segments. Equals compares only the part of each key before a localized separator, and it also
 * requires the two full paths to differ.
 */
using System;
using System.Text;
using System.IO;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.Underlay
{
	internal class UnderlayFileInfo
	{
        private string m_fullPath;
        private string m_incomingPath;
        private string m_key;

        public UnderlayFileInfo(string path, string key) {
            m_fullPath = path;
            m_key = key;
        }

		public string Key 
		{
			get { return m_key; }
			set { m_key = value; }
		}

		public string FullPath
		{
			get { return m_fullPath; }
		}

		public string NoPath
		{
			get { return Path.GetFileName( m_fullPath ); }
		}

		public string IncomingPath
		{
			get { return m_incomingPath; }
			set { m_incomingPath = value; }
		}

		public string RelPath 
		{
			get 
			{
				// With no filename on the active database, the property returns null.
				string currpath = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database.Filename;
				if ( currpath != null ) 
				{
					string[] currtoks = currpath.Split( Path.DirectorySeparatorChar );
					string[] pagetoks = FullPath.Split( Path.DirectorySeparatorChar );

					// Do we share the same partition?
					if ( currtoks[ 0 ] != pagetoks[ 0 ] )
						return null;

					// Counts the leading directory segments the two paths share; the drive segment
					// at index 0 was already checked.
					int lasti = 1;
					for ( ; currtoks[ lasti ] == pagetoks[ lasti ] && ( lasti < currtoks.Length && lasti < pagetoks.Length ); ++lasti );

					string relpath = "";
					int i;
					// Adds one "..\" for each folder the drawing sits below the common root; its
					// last token is the file name, so it is skipped. For the drawing C:\a\b\d.dwg
					// and the file C:\a\c\f.pdf, lasti is 2, giving "..\".
					for ( i = lasti ; i < currtoks.Length - 1 ; ++i )
						relpath += ".." + Path.DirectorySeparatorChar;

					// A file in the drawing's own folder gets ".\" instead; C:\a\d.dwg and
					// C:\a\f.pdf give ".\f.pdf".
					if ( relpath == "" )
						relpath = "." + Path.DirectorySeparatorChar;

					for ( i = lasti ; i < pagetoks.Length - 1 ; ++i )
						relpath += pagetoks[ i ] + Path.DirectorySeparatorChar;

					// Appends the file name; the earlier example ends as "..\c\f.pdf".
					relpath += pagetoks[ i ];

					return relpath;
				}
				return null;
			}
		}

		public override string ToString()
		{
			return "(" + m_fullPath + ", " + m_key + ")";
		}

		/// <summary>
		/// Trims each key at the first separator, so keys that share a prefix before it match. The
		/// result is true only when those prefixes are equal and the full paths differ, which makes
		/// an entry with its own path unequal to itself.
		/// </summary>
		public override bool Equals(object obj)
		{
			UnderlayFileInfo other = (UnderlayFileInfo)obj;

			int ind = Key.IndexOf( LocalResources.GetString( "IDS_SHEETKEYSEPARATOR" ) );
			string key1 = Key.Substring( 0, ind < 0? Key.Length : ind ).Trim();

			int ind2 = other.Key.IndexOf( LocalResources.GetString( "IDS_SHEETKEYSEPARATOR" ) );
			string key2 = other.Key.Substring( 0, ind2 < 0? other.Key.Length : ind2 ).Trim();

			return key1 == key2 && other.FullPath != FullPath;
		}

		public override int GetHashCode()
		{
			return base.GetHashCode ();
		}
	}
}
