/*
 * Base for layer and filter rows in the layer manager: it declares the editable layer properties
 * as untyped abstract members and supplies the change hooks that subclasses call after storing a
 * new value. Each hook raises PropertyChanged with the property's name. All hooks except the name
 * and on/off hooks first set RegenRequired to 1 on the current LayerViewManager. ValidateName
 * checks a proposed name in a fixed order: non-empty, then unique among layers or filters, then
 * accepted by the database's symbol-name rules. It shows a message and returns false at the first
 * failure.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
namespace Autodesk.AutoCAD.LayerManager
{
	internal abstract class AbstractLayerRecord
	{
		public event PropertyChangedEventHandler PropertyChanged;
		/// <summary>
		/// Raises the event only when a handler is attached; the name passed tells listeners which
		/// property changed.
		/// </summary>
		protected virtual void OnPropertyChanged(string name)
		{
			if ( PropertyChanged != null )
				PropertyChanged(this, new PropertyChangedEventArgs(name));
		}

		/// <summary>
		/// Unlike most hooks below, a name change does not set RegenRequired.
		/// </summary>
		protected virtual void OnNameChanged()
		{
			OnPropertyChanged("Name");
		}

		/// <summary>
		/// Trims val before every check, and a null val throws on Trim. The type prefix selects
		/// resource keys such as LayerErrorTooFewChars or FilterErrorTooFewChars; any record that
		/// is not a LayerRecord uses the Filter prefix.
		/// </summary>
		public bool ValidateName(string val)
		{
			string trimstring = val.Trim();

			string type;
			if (this is LayerRecord)
				type = "Layer";
			else
				type = "Filter";
			LayerViewManager lvmgr = LayerViewManager.Current;

	        if (trimstring.Length == 0)
	        {
				LayerViewManager.ShowMessage(LocalResources.GetString(string.Concat(type, "ErrorTooFewChars"))); 
				return false;
	        }

			// A match on the record itself is allowed, so re-entering a record's current name
			// passes; only a different record with that name fails.
			if ( this is LayerRecord )
			{
				LayerRecord lr = lvmgr.FindLayer(trimstring);
				if ( lr != null && lr != this)
				{
					LayerViewManager.ShowMessage( LocalResources.GetString(string.Concat(type, "ErrorNonUniqueName")) );
					return false;
				}
			}
			if ( this is LayerFilterProxy )
			{
				LayerFilterProxy fr = lvmgr.FindFilter(trimstring);
				if ( fr != null && fr != this)
				{
					LayerViewManager.ShowMessage( LocalResources.GetString(string.Concat(type, "ErrorNonUniqueName")) );
					return false;
				}
			}

			ErrorStatus msg;

			// Compatibility mode comes from the current database. Status codes other than the
			// three handled below fall through, and the name is accepted.
			msg = SymbolUtilityServices.ValidateCompatibleSymbolName(trimstring, true, false, SymbolUtilityServices.IsCompatibilityMode(lvmgr.CurrentDatabase));
			switch (msg)
			{
			case ErrorStatus.Ok:
				// no error
				break;

			case ErrorStatus.InvalidInput:
				// Build appropriate message
				Debug.Assert(trimstring.Length > 0);
		        if (lvmgr.CurrentDatabase.AllowExtendedNames)
					LayerViewManager.ShowMessage(string.Format(LocalResources.GetString(string.Concat(type, "ErrorInvalidChars")), LocalResources.GetString("IDS_NOM_BAD_CHARSET_ESN")));
		        else
					LayerViewManager.ShowMessage(string.Format(LocalResources.GetString(string.Concat(type, "ErrorInvalidChars")), LocalResources.GetString("IDS_NOM_BAD_CHARSET")));
				return false;

			// The limit shown is 255 when the database allows extended names and 31 otherwise.
			case ErrorStatus.InvalidSymTableNameLength:
				{
					int maxchars = 31;
			        if (lvmgr.CurrentDatabase.AllowExtendedNames)
						maxchars = 255;

					LayerViewManager.ShowMessage(string.Format(LocalResources.GetString(string.Concat(type, "ErrorMoreThanMaxChars")), maxchars));
					return false;
				}
            }

	        return true;
		}

		protected virtual void OnIsFrozenChanged()
		{
			// Frozen, viewport, lock, colour, linetype, plot, lineweight, description, usage and
			// erase changes all flag a regen before notifying.
			LayerViewManager.Current.RegenRequired = 1;
			OnPropertyChanged("IsFrozen");
		}

		protected virtual void OnIsOnChanged()
		{
			// Toggling on/off notifies without setting RegenRequired.
			OnPropertyChanged("IsOn");
		}

		protected virtual void OnViewportVisibilityDefaultChanged()
		{
			LayerViewManager.Current.RegenRequired = 1;
			OnPropertyChanged("ViewportVisibilityDefault");
		}

		protected virtual void OnViewportVisibilityCurrentChanged()
		{
			LayerViewManager.Current.RegenRequired = 1;
			OnPropertyChanged("ViewportVisibilityCurrent");
		}

		protected virtual void OnIsLockedChanged()
		{
			LayerViewManager.Current.RegenRequired = 1;
			OnPropertyChanged("IsLocked");
		}

		protected virtual void OnColorChanged()
		{
			LayerViewManager.Current.RegenRequired = 1;
			OnPropertyChanged("Color");
		}

		protected virtual void OnLinetypeNameChanged()
		{
			LayerViewManager.Current.RegenRequired = 1;
			OnPropertyChanged("LinetypeName");
		}

		protected virtual void OnIsPlottableChanged()
		{
			LayerViewManager.Current.RegenRequired = 1;
			OnPropertyChanged("IsPlottable");
		}

		protected virtual void OnLineWeightChanged()
		{
			LayerViewManager.Current.RegenRequired = 1;
			OnPropertyChanged("LineWeight");
		}

		protected virtual void OnPlotStyleNameChanged()
		{
			LayerViewManager.Current.RegenRequired = 1;
			OnPropertyChanged("PlotStyleName");
		}

		protected virtual void OnDescriptionChanged()
		{
			LayerViewManager.Current.RegenRequired = 1;
			OnPropertyChanged("Description");
		}

		protected virtual void OnIsUsedChanged()
		{
			LayerViewManager.Current.RegenRequired = 1;
			OnPropertyChanged("IsUsed");
		}

		protected virtual void OnIsErasedChanged()
		{
			LayerViewManager.Current.RegenRequired = 1;
			OnPropertyChanged("IsErased");
		}

		/// <summary>
		/// The properties are typed object so a value can be a real setting or a placeholder such
		/// as DBNull, which filter components use for an unset condition.
		/// </summary>
		public abstract object Name { get; set; }

		public abstract object IsFrozen { get; set; }

		public abstract object IsOn { get; set; }

		public abstract object ViewportVisibilityDefault { get; set; }

		public abstract object ViewportVisibilityCurrent { get; set; }

		public abstract object IsLocked { get; set; }

		public abstract object Color { get; set; }

		public abstract object LinetypeName { get; set; }

		public abstract object IsPlottable { get; set; }

		public abstract object LineWeight { get; set; }

		public abstract object PlotStyleName { get; set; }

		public abstract object Description { get; set; }

		public abstract object IsUsed { get; set; }

		/// <summary>
		/// Erasing is allowed unless a subclass overrides this.
		/// </summary>
		public virtual bool AllowErase { get { return true; } }

		public abstract bool IsErased { get; set; }
	}
}
