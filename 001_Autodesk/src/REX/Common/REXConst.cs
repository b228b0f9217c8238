/*
 * Holds the strings and numbers the REX engine shares: registry key and value names, folder and
 * file names, resource keys, host application names, run-context and operation names, and keys for
 * objects passed between components. Most members are const, so their values are compiled into the
 * code that uses them. Four members are static properties instead. Three of them forward to
 * REXVersionControl, and one picks the Civil3D ProgId from the product configuration, so these
 * four are read fresh on each access. The nested structs only group related constants under one
 * name and hold no instance data.
 */
using System;
using System.Globalization;
using System.Reflection;
using System.Resources;

namespace REX.Common
{
	// Constant's definition
	internal static class REXConst
	{
		// Rex name
		public const string REX_Name = "Extensions";
		/// <summary>
		/// Differs from REX_Name: the value adds a REX_ prefix and an underscore, so the two names
		/// are not interchangeable.
		/// </summary>
		public const string REX_NameInternal = "REX_Extensions";

		// Language info
		public const long ENG_ResDefaultLanguage = 1;
		/// <summary>
		/// Culture name in the language-region form that CultureInfo accepts;
		/// ENG_ResDefaultLanguage above is a separate numeric default kept beside it.
		/// </summary>
		public const string ENG_ResDefaultCulture = "en-US";

		// Extension of RExD vs RExT file
		public const string REXFileExtensionName = "rxd";
		/// <summary>
		/// Both extensions are stored without a leading dot, so a file name needs one added, e.g.
		/// "model" + "." + REXFileExtensionName gives model.rxd.
		/// </summary>
		public const string REXFileExtensionNameTemp = "rxt";

		// REX.Service params
		public const string SRV_ChannelPort = "9191";
		public const string SRV_MutexName = "REX.Service";

		// Environment
		public const string ENG_RegKey = @"SOFTWARE\Autodesk";
		/// <summary>
		/// Path under Wow6432Node, where 64-bit Windows keeps the 32-bit view of HKLM\SOFTWARE;
		/// ENG_RegKey above is the native path. Neither names a hive, so the hive is chosen where
		/// the key is opened.
		/// </summary>
		public const string ENG_RegKey64 = @"SOFTWARE\Wow6432Node\Autodesk";
		/// <summary>
		/// Single key or value names with no backslash; joining ENG_RegKey, a backslash and this
		/// value gives SOFTWARE\Autodesk\Extensions.
		/// </summary>
		public const string ENG_RegKeyREX = @"Extensions";
		public const string ENG_RegKeyValLang = "Language";
		public const string ENG_RegKeyCultureInfo = @"CultureInfo";		
		public const string ENG_RegKeyVersionName = "VersionName";
		public const string ENG_RegKeyVal = "Engine";
		public const string ENG_RegKeyVersion = "Version";
		public const string ENG_RegKeyValDir = "Directories";
		public const string ENG_RegKeyValContexts = "Contexts";
		public const string ENG_RegKeyValUserMod = "UserModules";
		public const string ENG_RegKeyValMod = "Modules";
		public const string ENG_RegKeyValDoc = "Documents";
		public const string ENG_RegKeyValRoot = "Root";		
		public const string ENG_RegKeyValProducts = "Products";
		public const string ENG_RegKeyValFramework = "Framework";
		/// <summary>
		/// Same string as ENG_RegKeyREX and REX_Name, yet a separate constant, so changing one
		/// leaves the others as they are.
		/// </summary>
		public const string ENG_RegKeyValExtensions = "Extensions";


		/// <summary>
		/// Property rather than const: each read takes the value from REXVersionControl, so it is
		/// not fixed into callers at compile time the way the const members are.
		/// </summary>
		public static String ENG_DedicatedCompatibileVersionName { get { return REXVersionControl.ENG_DedicatedCompatibileVersionName; } }
		/// <summary>
		/// Same forwarding as the line above, to a different REXVersionControl member.
		/// </summary>
		public static String ENG_DedicatedVersionName { get { return REXVersionControl.ENG_DedicatedVersionName; } }

		public const string ENG_LocConfiguration = "Configuration";
		public const string ENG_LocAssemblyCache = "AssemblyCache";
		public const string ENG_LocAssemblies = "Assemblies";
		public const string ENG_LocFoundation = "Foundation";
		public const string ENG_LocComponents = "Components";
		public const string ENG_LocInterop = "Interop";
		/// <summary>
		/// The three dotted names below extend ENG_LocModulesShared with a suffix, so Shared,
		/// Shared.ASD, Shared.Robot and Shared.Revit are four distinct folder names.
		/// </summary>
		public const string ENG_LocModulesShared = "Shared";
		public const string ENG_LocModulesSharedASD = "Shared.ASD";
		public const string ENG_LocModulesSharedRobot = "Shared.Robot";
		public const string ENG_LocModulesSharedRevit = "Shared.Revit";

		/// <summary>
		/// Relative paths written as verbatim strings with one backslash; having no root, they need
		/// a base directory before they form a full path.
		/// </summary>
		public const string ENG_UserLocationBase = @"Autodesk\REX";
		/// <summary>
		/// Shares the Autodesk parent folder with ENG_UserLocationBase but ends in a different
		/// folder.
		/// </summary>
		public const string ENG_UserLocationModules = @"Autodesk\Extensions";
		public const string ENG_FileModulesConfiguration = "REX.xml";
		public const string ENG_FileSettings = "settings.xml";
		public const string ENG_FilePreferences = "preferences.xml";
		/// <summary>
		/// Only a prefix, not a full file name; the three file names above include their .xml
		/// extension.
		/// </summary>
		public const string ENG_FileUnitsPrefix = "units";

		// Dedicated file for ACad OLE object
		public const string AREX_Application = "{BAB78A1C-56DF-430E-A3EF-E31C887F175E}";

		/// <summary>
		/// Computed on each read. It asks REXVersionControl for the Civil3D product. When none is
		/// found, or its Platform is null or empty, it returns a fixed ProgId string; otherwise it
		/// returns the product's ProgId. The test looks at Platform, while the value returned is
		/// ProgId.
		/// </summary>
		public static String REX_Civil3DProgIdApp
		{
			get
			{
				Autodesk.REX.Framework.REXConfigurationProduct Prod = REXVersionControl.GetConfigurationProduct(Autodesk.REX.Framework.REXInterfaceType.Civil3D);
				if (Prod == null || String.IsNullOrEmpty(Prod.Platform))
					return "AeccXUiLand.AeccApplication.8.0";
				else
					return Prod.ProgId;
			}
		}
		/// <summary>
		/// Forwarded like the dedicated version names, so it reflects REXVersionControl at the time
		/// of the read.
		/// </summary>
		public static String REX_RCadConnection { get { return REXVersionControl.REX_RCadConnection; } }

		// Framework defaults

		// Application
		public const string REX_RevitName = "Revit";
		public const string REX_RevitSubNameStructure = "Structure";
		public const string REX_RevitSubNameArchitecture = "Architecture";
		public const string REX_RevitSubNameMEP = "MEP";
		public const string REX_RevitSubNameOneBox = "";
		/// <summary>
		/// Host names here repeat values found in RunContext (Revit, ESOP, RCad, Robot, CBSPro,
		/// Civil3D, Inventor), ASD excepted, but they are separate constants, so editing one set
		/// does not change the other.
		/// </summary>
		public const string REX_ESOPName = "ESOP";
		public const string REX_RCadName = "RCad";
		public const string REX_ASDName = "ASD";
		public const string REX_RobotName = "Robot";
		public const string REX_CBSProName = "CBSPro";
		public const string REX_Civil3DName = "Civil3D";
		public const string REX_InventorName = "Inventor";

		// Product XML filename
		public const string ENG_ProductXML = "product.xml";

		// Product file resource
		public const string REX_ProductTrademarksFile = "REX_ProductTrademarksFile";

		// Product icon resource
		public const string REX_ProductResIcon = "REX_Icon";

		// SubscriptionIcon icon resource
		public const string REX_ProductDataSubscriptionIcon = "SubscriptionIcon";

		// Product About HTML resource
		public const string REX_ProductAboutHTML = "REX_ProductAboutHTML";

		// Product Support About String
		public const string REX_ProductSupportAbout = "REX_ProductSupportAbout";

		// Product About Image resource
		public const string REX_ProductResAbout = "REX_AboutBitmap";

		// Product Name data
		public const string REX_ProductDataName = "REX_ProductName";

		// Product Sub Name data
		public const string REX_ProductDataSubName = "REX_ProductSubName";
		/// <summary>
		/// Separate key from REX_ProductDataSubName, for the default form of the sub name.
		/// </summary>
		public const string REX_ProductDataSubNameDefault = "REX_ProductSubNameDefault";

		// Product URL
		public const string REX_ProductDataURL = "REX_URL";
		// Product Feedback URL
		public const string REX_ProductDataFeedbackURL = "REX_FeedbackURL";

		// Product URL Description
		public const string REX_ProductDataURLDesc = "REX_URLDescription";

		// Product external reference to object
		public const string REX_ProductRefObject = "REX_ProductObject";

		// Product option
		public const string REX_Options = "REX_Options";
		// Product options strings
		public const string REX_Options_Subscription = "subscription";

		// Product language
		public const string REX_Language = "REX_Language";

		// Product additional version name
		public const string REX_AdditionalVersionName = "REX_AdditionalVersionName";

		// Product dedicated bitmap (for splash screen)
		public const string REX_Bitmap_About = "REX_Bitmap_About";

		// Product icon data 16
		public const string REX_ProductDataBitmap_16 = "REX_Bitmap_16";

		// Product icon data 32
		public const string REX_ProductDataBitmap_32 = "REX_Bitmap_32";

		// Levels refresh
		public const string REX_LevelsRefresh = "REFRESH";

		// This property is internal for REX but may be provided if the pane option is supported.
		public const string REX_ManagerCommand_Hide = "ManagerCommand_Hide";

		// Parameters file name
		public const string REX_ParametersName = "Extensions.Parameters";

		// Running context
		public struct RunContext
		{
			// Civil3D
			public const string Civil3D = "Civil3D";

			// Inventor
			public const string Inventor = "Inventor";

			// RCad
			public const string RCad = "RCad";

			// Robot
			public const string Robot = "Robot";

			// Revit
			public const string Revit = "Revit";

			// ESOP
			public const string ESOP = "ESOP";

			// CBSPro
			public const string CBS = "CBSPro";

			// Main operations
			public const string OperationClear = "OperationClear";
			public const string OperationUpdate = "OperationUpdate";
			public const string OperationEditTemplate = "OperationEditTemplate";

			// RCad prepared operations
			public const string RCadCreate = "ASDCreate";
			/// <summary>
			/// RCadModify and the names after it, like RCadCreate above, hold values that start
			/// with ASD, so an incoming string must be matched against the value, e.g. RCadCreate
			/// equals ASDCreate.
			/// </summary>
			public const string RCadModify = "ASDModify";
			public const string RCadMcopy = "ASDMcopy";
			public const string RCadUpdate = "ASDUpdate";
			public const string RCadGenerate = "ASDGenerate";
			public const string RCadFormwork = "ASDFormwork";
			public const string RCadCreate3d = "ASDCreate3d";
			/// <summary>
			/// ASDCreate3d is a prefix of ASDCreate3dShape, so a StartsWith test on the shorter
			/// value also matches the longer one; only exact comparison keeps them apart.
			/// </summary>
			public const string RCadCreate3dShape = "ASDCreate3dShape";
			public const string RCadCreateShape = "ASDCreateShape";

			public const string QueryUserInterface = "UserInterface";
			public const string QueryAPIInterface = "APIInterface";
		};

		// Journaling
		public struct Journaling
		{
			/// <summary>
			/// The pair names a journaled module and its data; both values start with
			/// REXJournaling.
			/// </summary>
			public const string ModuleName = "REXJournalingModuleName";
			public const string ModuleData = "REXJournalingModuleData";
		};

		/// <summary>
		/// These reference names share the REX_ prefix. ENG_SystemRefParent is also a prefix of
		/// ENG_SystemRefParentCurrent, so only exact matching tells them apart.
		/// </summary>
		public const string ENG_SystemRefParent = "REX_Parent";
		public const string ENG_SystemRefParentCurrent = "REX_ParentCurrent";
		public const string ENG_SystemRefRunContext = "REX_RunContext";
		public const string ENG_SystemRefVerifySelection = "REX_VerifySelection";
		public const string ENG_SystemRefNoUI = "REX_NoUI";
		public const string ENG_SystemRefTemplatePath = "REX_TemplatePath";
		public const string ENG_SystemNoMessageForOverwrite = "REX_NoMessageForOverwrite";

		// Revit product version
		public const string REX_ProductVersion = "ProductVersion";

		// Revit ExternalCommandData and Elements parameter names
		public const string REX_RevitObjectElements = "Elements";
		/// <summary>
		/// Value equals the name of the Revit API class ExternalCommandData.
		/// </summary>
		public const string REX_RevitObjectCommandData = "ExternalCommandData";
		public const string REX_RevitDataMessage = "Message";
		public const string REX_RevitObjectUpdaterData = "UpdaterData";

		// Civil3D object name
		public const string REX_Civil3DObject = "Civil3DApplication";
		/// <summary>
		/// Differs from REX_Civil3DObject by the ACad part, so the two keys address different
		/// objects.
		/// </summary>
		public const string REX_Civil3DACadObject = "Civil3DACadApplication";

		// Civil3D workspace name
		public const string REX_Civil3DWorkspace = "Civil 3D";

		// RCad object names
		public const string REX_RCadObject = "RCad";
		/// <summary>
		/// REX_RCadObject above shares its value with RunContext.RCad and REX_RCadName, while this
		/// name and REX_RCadRootObject are distinct keys.
		/// </summary>
		public const string REX_RCadACadObject = "RCadACad";
		public const string REX_RCadRootObject = "RCadRoot";

		// RCad Bar Database names
		public const string REX_RCadDataBaseBar = "bar_rex.mdb";
		/// <summary>
		/// Imperial counterpart of bar_rex.mdb; both are bare file names with no folder.
		/// </summary>
		public const string REX_RCadDataBaseBarImperial = "bar_rex_imperial.mdb";


		// Robot application object type
		public const string REX_RobotApplicationObject = "RobotApplication";

		// Robot project handle object type
		public const string REX_RobotRnfProjectObject = "RobotRnfProjectObject";

		// Inventor object name
		public const string REX_InventorApplicationObject = "InventorApplication";

		// Root object name
		public const string REX_RootObject = "RootObject";



		// Regional settings

		// Commands definition data
		public struct RegionalSettings
		{
			public const string Data_CommandDescription = "CommandDescription";
			public const string Data_CommandImage = "CommandImage";
		};

		// Communication definition

		// RCT mode
		public const string RCT_Geom_Mode = "RCT:GEOM";
		/// <summary>
		/// Both modes share the RCT: prefix, as do the FIXED_ON and FIXED_OFF commands below, so
		/// splitting a value on the colon gives RCT and the command word.
		/// </summary>
		public const string RCT_Reinf_Mode = "RCT:REINF";

		// RCT geometry dimension fixed enabled command
		public const string RCT_Geom_Dim_Fixed_Enabled = "RCT:FIXED_ON";
		// RCT geometry dimension fixed disabled command
		public const string RCT_Geom_Dim_Fixed_Disabled = "RCT:FIXED_OFF";

		// Description text in Module Resource file
		public const string ENG_ResModuleDescription = "REX_ModuleDescription";
		/// <summary>
		/// Like ENG_ResModuleDescription, the value is the resource key that is looked up, not the
		/// text itself.
		/// </summary>
		public const string ENG_ResVersionInfo = "REX_VersionInfo";

		// Interactive commands

		// Query
		public const string REX_InteractiveCommandQuery = "REX_InteractiveCommandQuery";

		// Call
		public const string REX_InteractiveCommandCall = "REX_InteractiveCommandCall";


		// Units

		// Unit data element name
		public const string ENG_UnitDataId = "Id";
		/// <summary>
		/// Id and IdInterface differ only by a suffix, and Units and InterfaceUnits only by a
		/// prefix, so these names need exact matching.
		/// </summary>
		public const string ENG_UnitDataIdInterface = "IdInterface";
		public const string ENG_UnitData = "Data";
		public const string ENG_UnitDataSuffix = "Suffix";
		public const string ENG_Units = "Units";
		public const string ENG_InterfaceUnits = "InterfaceUnits";
	}
}
