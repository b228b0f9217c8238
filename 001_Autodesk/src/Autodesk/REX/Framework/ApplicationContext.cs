namespace Autodesk.REX.Framework
{
	// Context object containing informations about calling
	public class REXApplicationContext
	{
		//! \brief Name of extension
		public string Name;
		//! \brief Description of extension
		public string Description;
		//! \brief Version of engine
		public string EngineVersion;
		//! \brief Parent
		public object Parent;
		//! \brief Culture id
		public int Language;
		//! \brief Units system
		public REXUnitsSystemType UnitsSystem;
		//! \brief Mode
		public REXMode Mode;
		//! \brief Control mode
		public REXControlMode ControlMode;
		//! \brief Product reference
		public REXProduct Product;
		//! \brief Preferences
		public IREXPreferences Preferences;
		//! \brief Units	
		public IREXUnits Units;
		//! \brief System interface	
		public IREXSystem System;
		//! \brief Manager interface
		public IREXManager Manager;
		//! \brief Command finish result
		public REXResultType Result;

		/// <summary>
		/// The defaults describe a modal dialog run in metric units with no host objects attached
		/// and no result yet; the caller fills in the interfaces afterwards.
		/// </summary>
		public REXApplicationContext()
		{
			Parent = null;
			// -1 marks that no culture id has been chosen yet; any real culture id is
			// non-negative.
			Language = -1;
			UnitsSystem = REXUnitsSystemType.Metric;
			Result = REXResultType.None;

			Name = "";
			Description = "";
			EngineVersion = "";
			Mode = REXMode.Dialog;
			ControlMode = REXControlMode.ModalDialog;

			Preferences = null;
			Units = null;
			System = null;
			Manager = null;

			// Product is assigned member by member rather than replaced, which only compiles if
			// REXProduct is a struct, so each member is reset in place on this field.
			Product.Type = REXInterfaceType.None;
			Product.Objects = null;
			Product.Data = null;
			Product.Resources = null;
			Product.Product = null;
		}
	}

	// Command
	public class REXCommand
	{
		// Command type
		public REXCommandType Command;

		// Command object
		public object CommandObject;

		/// <summary>
		/// Builds a command with no object attached; CommandObject stays null.
		/// </summary>
		public REXCommand(REXCommandType Command)
			: this(Command, null)
		{
		}
		public REXCommand(REXCommandType Command, object CommandObject)
		{
			this.Command = Command;
			this.CommandObject = CommandObject;
		}
	}
}
