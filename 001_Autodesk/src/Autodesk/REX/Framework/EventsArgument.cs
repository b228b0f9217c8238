using System;

namespace Autodesk.REX.Framework
{
	// Manager event arguments
	public class REXManagerEventArgs : EventArgs
	{
		// Event type
		public REXManagerEventType Type;

		// Additional data
		public object Object;
	}

	// Progress event
	public class REXProgressEventArgs : EventArgs
	{
		// Progress data
		public IREXProgress Progress;

		// Break job

		public bool Break;
	}

	// Errors event
	public class REXErrorsEventArgs : EventArgs
	{
		// Source of error
		public string Name;

		// Description of error
		public string Description;

		// Additional data
		public object Tag;	
	}

	/// <summary>
	/// A new instance shows values as decimals without exponent notation.
	/// </summary>
	public class REXUnitsSettings
	{
		// Units display format
		public REXUnitsDisplayTypes DisplayTypes;

		// Units format exponential display
		public bool Exponential;

		public REXUnitsSettings()
		{
			DisplayTypes = REXUnitsDisplayTypes.Decimal;
			Exponential = false;
		}
	}

	/// <summary>
	/// Data starts as an empty dictionary, never null, so handlers can add to it without checking
	/// first.
	/// </summary>
	public class REXUnitsCategorySettingsEventArgs : EventArgs
	{
		// Id
		public object ExternalUnitId;

		// Name
		public string Name;

		// Exponential
		public bool Exponential;

		// Precision
		public double Precision;

		// Definition - string display definition
		public string Definition;

		// Display type
		public REXUnitsDisplayTypes DisplayType;

		// Data tag
		public System.Collections.Generic.Dictionary<string, object> Data = new System.Collections.Generic.Dictionary<string, object>();

		// System
		public REXUnitsSystemType DisplaySystem;
	}
}
