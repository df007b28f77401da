/*
 * Exceptions for rejected layer property values. The abstract base carries the proposed value and
 * a flag for reporting on the UI. One subclass passes its message through with reporting on; the
 * other has no message and turns reporting off.
 */
using System;

namespace Autodesk.AutoCAD.LayerManager
{
	internal abstract class InvalidPropertyValueException : Exception
	{
		private object proposedValue_;

		private bool	reportOnUI_;

		public InvalidPropertyValueException( string message, object proposedValue )
			: base(message)
		{
			proposedValue_ = proposedValue;
			// Reporting on the UI is the default when the flag is not given.
			reportOnUI_ = true;
		}

		public InvalidPropertyValueException( string message, object proposedValue, bool reportOnUI )
			: base(message)
		{
			proposedValue_ = proposedValue;
			reportOnUI_ = reportOnUI;
		}

		public object ProposedValue
		{
			get { return proposedValue_; }
		}

		public bool ReportOnUI
		{
			get { return reportOnUI_; }
		}
	}
	
	internal class CurrentLayerFreezeException : InvalidPropertyValueException
	{
		public CurrentLayerFreezeException( string message, object proposedValue )
			: base(message, proposedValue)
		{
		}
	}

	internal class CurrentLayerOffAbortedException : InvalidPropertyValueException
	{
		/// <summary>
		/// Passes a null message with reportOnUI false.
		/// </summary>
		public CurrentLayerOffAbortedException(object proposedValue )
			: base(null, proposedValue, false)
		{
		}
	}
}
