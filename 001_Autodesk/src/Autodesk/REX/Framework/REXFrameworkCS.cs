/*
 * Defines the shared data model and contracts of an extension framework. It holds catalogues, the
 * enums and event-argument types its callbacks use, the XML tag names as constants, and the
 * interfaces that hosts and extensions implement. REXCatalogue and REXCatalogues are the only
 * types with behaviour. Each REXCatalogue creates its own REXDatabases and points it back at
 * itself. REXCatalogues keeps each added catalogue pointed back at the list, and finds catalogues
 * by name without regard to case. The interfaces carry no shared state; they only fix which
 * members an implementer must supply, and several extend one another, so implementing a later one
 * means supplying every earlier one too.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

using System.Resources;
using System.ComponentModel;


using System.Collections.Generic;
using System.Linq;

using System.Xml.XPath;
using System.Reflection;
using Microsoft.Win32;


using System.Xml.Serialization;


using System.Security.Cryptography;



namespace Autodesk.REX.Framework
{
    public class REXCatalogue
    {
      /// <summary>
      /// Back-reference to the owning list. It is set only by REXCatalogues.Add and AddRange and
      /// stays null until then. Those methods are declared with new, which hides rather than
      /// overrides. A call through a List&lt;REXCatalogue&gt; or IList reference, or through
      /// Insert, runs the base method and leaves this field unset.
      /// </summary>
      internal REXCatalogues catalogues;
      string name;
      string description;
      bool visible;
      bool useCertificatedFamilies;
      REXCatalogue related;
      string fullPath;
      /// <summary>
      /// Created along with the catalogue and never replaced, because Databases has no setter. This
      /// keeps the back-reference set in the constructor valid for the catalogue's whole lifetime.
      /// </summary>
      REXDatabases databases = new REXDatabases();

      public REXCatalogue()
      {
        // Gives the database collection its owner before any caller can reach it through
        // Databases.
        databases.catalogue = this;
      }
      public string Name
      {
        get
        {
          return name;
        }
        set
        {
          name = value;
        }
      }
      public string Description
      {
        get
        {
          return description;
        }
        set
        {
          description = value;
        }
      }
      public string FullPath
      {
        get
        {
          return fullPath; 
        }
        set
        {
          fullPath = value; 
        }
      }
      public bool Visible
      {
        get
        {
          return visible;
        }
        set
        {
          visible = value;
        }
      }
      public bool UseCertificatedFamilies
      {
        get
        {
          return useCertificatedFamilies;
        }
        set
        {
          useCertificatedFamilies = value;
        }
      }
      /// <summary>
      /// Another catalogue, stored as given with no checks. It can be null or even this same
      /// catalogue.
      /// </summary>
      public REXCatalogue Related
      {
        get
        {
          return related;
        }
        set
        {
          related = value;
        }
      }
      public REXDatabases Databases
      {
        get
        {
          return databases;
        }
      }

      /// <summary>
      /// Null until the catalogue is added through REXCatalogues.Add or AddRange. If the same
      /// catalogue is added to a second list, this then returns the later list.
      /// </summary>
      public REXCatalogues Catalogues
      {
        get
        {
          return catalogues;
        }
      }
      /// <summary>
      /// Auto-property that defaults to false. Nothing shown here reads it.
      /// </summary>
      public bool UserDatabases
      {
        get;
        set;
      }

      /// <summary>
      /// Caller-owned value that the shown code never reads or changes.
      /// </summary>
      public object Tag
      {
        get;
        set;
      }
    }
    /// <summary>
    /// A plain List of catalogues with two additions: Add and AddRange also set each item's
    /// back-reference, and there are lookups by name or KnownNames. Duplicate names are allowed;
    /// lookups then return every match, or the lowest-index one.
    /// </summary>
    public class REXCatalogues : List<REXCatalogue>
    {
      IREXRegionalSettings settings;
      string userFullPath;

        /// <summary>
        /// Lookups by these values compare the lowercased member name. For example,
        /// ReinforcementBars becomes "reinforcementbars" and matches a catalogue named
        /// "ReinforcementBars" or "REINFORCEMENTBARS". Values start at 1, so default(KnownNames) is
        /// 0, whose ToString is "0"; it matches only a catalogue literally named "0".
        /// </summary>
        public enum KnownNames
        {
          Profiles = 1,
          Bolts = 2,
          Materials = 3,
          ReinforcementBars = 4,
          ReinforcementShapes = 5,
        }

        public enum Paths
        {
            System = 0,
            User = 1,
        }



      /// <summary>
      /// Stores the item first and then sets its back-reference. A null item is still appended by
      /// base.Add, after which the assignment throws NullReferenceException, so the list keeps the
      /// null entry.
      /// </summary>
      public new void Add(REXCatalogue item)
      {
        base.Add(item);
        item.catalogues = this;
      }
      /// <summary>
      /// Enumerates the collection twice, once in base.AddRange and once in the loop. A lazily
      /// built sequence therefore runs twice and needs to yield the same objects both times for the
      /// stored items and the back-referenced items to match. A null collection makes base.AddRange
      /// throw ArgumentNullException before anything is added.
      /// </summary>
      public new void AddRange(IEnumerable<REXCatalogue> collection)
      {
        base.AddRange(collection);
        foreach (var i in collection)
        {
          i.catalogues = this;
        }
      }


      /// <summary>
      /// Returns the first case-insensitive match, or null when nothing matches. It never throws
      /// for a missing name.
      /// </summary>
      public REXCatalogue this [string Name]
      {
        get
        {
          return GetOne(Name);
        }
      }
      public REXCatalogue this[KnownNames Name]
      {
        get
        {
          return GetOne(Name);
        }
      }
      public string UserFullPath
      {
        get
        {
          return userFullPath;
        }
        set
        {
          userFullPath = value;
        }
      }
      /// <summary>
      /// Get always returns a list from ToList and never null, so a miss ends in the empty-list
      /// branch and returns null. When several catalogues share a name, such as "Profiles" at index
      /// 2 and "profiles" at index 5, the one at index 2 is returned.
      /// </summary>
      public REXCatalogue GetOne(string Name)
      {
        List<REXCatalogue> list = Get(Name);
        if (list != null && list.Count > 0)
          return list[0];
        else
          return null;
      }
      public REXCatalogue GetOne(KnownNames Name)
      {
        List<REXCatalogue> list = Get(Name);
        if (list != null && list.Count > 0)
          return list[0];
        else
          return null;
      }
      /// <summary>
      /// Lowercases both sides with the current culture's ToLower and compares them with ==. A null
      /// Name throws before the search starts. A catalogue whose Name is null throws inside the
      /// lambda as soon as it is reached.
      /// </summary>
      public List<REXCatalogue> Get(string Name)
      {
        Name = Name.ToLower();
        return this.Where((ct) => { return ct.Name.ToLower() == Name; }).ToList();
      }
      /// <summary>
      /// Same comparison as the string overload, using the enum member's name. An undefined numeric
      /// value such as (KnownNames)9 becomes "9".
      /// </summary>
      public List<REXCatalogue> Get(KnownNames Name)
      {
        string name = Name.ToString().ToLower();
        return this.Where((ct) => { return ct.Name.ToLower() == name; }).ToList();
      }

      /// <summary>
      /// Stored only. The name lookups above do not consult it.
      /// </summary>
      public IREXRegionalSettings Settings
      {
        get
        {
          return settings;
        }
        set
        {
          settings = value;
        }
      }

    }

    /// <summary>
    /// Result carried back in REXRegionalSettingsFormEventArgs.DialogResult and returned by
    /// IREXRegionalSettingsForm.ShowDialog. None is 0 and is the default for an unset field.
    /// </summary>
    public enum REXDialogResult
    {
      None,
      OK,
      Cancel,
      Abort,
      Retry,
      Ignore,
      Yes,
      No,

    }

    /// <summary>
    /// Public mutable fields with no constructor, so every field starts as null or
    /// REXDialogResult.None until it is assigned.
    /// </summary>
    public class REXRegionalSettingsFormEventArgs : EventArgs
    {
      public string Name;
      public object Object;
      public REXDialogResult DialogResult;
    }

    public delegate void REXRegionalSettingsFormEventHandler(object sender, REXRegionalSettingsFormEventArgs e);


    /// <summary>
    /// Name and Type are fixed at construction but remain public fields that a handler can
    /// overwrite.
    /// </summary>
    public class REXRegionalSettingsCatalogueControlEventArgs : EventArgs
    {
      public enum EventType
      {
        Added,
        Removed,
        Selected,
        MovedUp,
        MovedDown,
        SetCurrent,
      }
      public EventType Type;
      public string Name;

      public REXRegionalSettingsCatalogueControlEventArgs(EventType type, string name)
      {
        this.Type = type;
        this.Name = name;
      }
    }

    public delegate void REXRegionalSettingsCatalogueControlEvent(object sender, REXRegionalSettingsCatalogueControlEventArgs e);


    /// <summary>
    /// Values start at 1: Dialog is 1, ModalDialog 2 and Control 3. A zero default has no name.
    /// </summary>
    public enum REXControlMode
    {
      Dialog = 1,
      ModalDialog,
      Control,
    }

        
    /// <summary>
    /// Numbering runs from PreferencesChanged = 1 up to DocumentChanged = 26 without gaps, and Code
    /// then jumps to 200. New members appended after DocumentChanged would take 27, 28 and so on,
    /// and stay clear of Code.
    /// </summary>
    public enum REXEventType
    {
      PreferencesChanged = 1,
      DocumentSynchronizingWithCentral,
      DocumentSynchronizedWithCentral,
      DocumentSavingAs,
      DocumentSaving,
      DocumentSavedAs,
      DocumentSaved,
      DocumentPrinting,
      DocumentPrinted,
      DocumentOpening,
      DocumentOpened,
      DocumentCreating,
      DocumentCreated,
      DocumentClosing,
      DocumentClosed,
      ViewPrinting,
      ViewPrinted,
      FileImporting,
      FileImported,
      FileExporting,
      FileExported,
      SelectionChanged,
      ElementModified,
      ElementAdded,
      ElementRemoved,
      DocumentChanged,
      Code = 200,
    }

    /// <summary>
    /// Create is 1, Run 2 and Results 3. A value left at default 0 matches no member.
    /// </summary>
    public enum REXErrorContext
    {
      Create = 1,
      Run,
      Results,

    }
    /// <summary>
    /// Ordered by rising severity from Info = 1 to Critical = 4, so numeric comparisons such as
    /// level &gt;= REXErrorLevel.Error select Error and Critical.
    /// </summary>
    public enum REXErrorLevel
    {
      Info = 1,
      Warning,
      Error,
      Critical,
    }
    public delegate void REXErrorsEventHandler(object sender, REXErrorsEventArgs e);

    /// <summary>
    /// None is 0 and the rest count up from Revit = 1 to Inventor = 9. This is the type the
    /// IREXUnits Interface and Base overloads take.
    /// </summary>
    public enum REXInterfaceType
    {
      None = 0,
      Revit = 1,
      ESOP,
      RCAD,
      Robot,
      CBSPro,
      Common,
      ASD,
      Civil3D,
      Inventor,
    }

    public enum REXVersionType
    {
      Engine = 0,
      Common,
      Controls,
      Math,
      CommercialEngine,
    }

    /// <summary>
    /// None is 0, the default for an uninitialised result. Succeeded is 3.
    /// </summary>
    public enum REXResultType
    {
      None,
      Cancelled,
      Failed,
      Succeeded,
    }

    public enum REXStatusType
    {
      None = 0,
      Visible = 1,
      Hidden,
      Closed,
      Busy,
    }

    /// <summary>
    /// Apply to Query take 1 to 8, and Status is fixed at 20, leaving 9 to 19 free.
    /// </summary>
    public enum REXCommandType
    {
      Apply = 1,
      OK,
      Run,
      Close,
      Help,
      About,
      Command,
      Query,
      Status = 20,

    }

    
    /// <summary>
    /// Spaced by 100, so numeric comparisons order them: LevelHi (300) &gt; LevelMiddle (200) &gt;
    /// LevelLow (100).
    /// </summary>
    public enum REXLevel
    {
      LevelLow = 100,
      LevelMiddle = 200,
      LevelHi = 300,
    }

    public enum REXManagerEventType
    {
      ReginalSettingsLoad = 0,
      ReginalSettingsChanged,
    }
    /// <summary>
    /// The arguments are passed by ref. A handler may therefore assign a new REXManagerEventArgs to
    /// e, and the code that raised the event sees the replacement.
    /// </summary>
    public delegate void REXManagerHandler(object sender, ref REXManagerEventArgs e);

    public enum REXMode
    {
      Application = 1,
      Dialog,
    }

    public enum REXProductObjectType
    {
      None,
      Assembly,
      COM,
    }

    public enum REXPresentationTechnologyType
    {
      None=0,
      Forms,
      WPF,
    }
    /// <summary>
    /// Not marked Flags. Break is 1, which is the value IREXProgress.Buttons and SetButtonText
    /// expect after a cast to long.
    /// </summary>
    public enum REXProgressButtons
    {
      None = 0,
      Break = 1,
    }
    
    public delegate void REXProgressEventHandler(object sender, REXProgressEventArgs e);

    /// <summary>
    /// Bit flags meant to be OR-combined. For example, Add | Remove | Order is 1 + 2 + 8 = 11.
    /// There is no zero member, so an empty set is
    /// (REXRegionalSettingsCatalogueControlOptionsType)0.
    /// </summary>
    [Flags()]
    public enum REXRegionalSettingsCatalogueControlOptionsType
    {
      Add = 1,
      Remove = 2,
      Current = 4,
      Order = 8,
      Certified = 16,
      User = 32,
    }

    /// <summary>
    /// Bit flags. Name | Description is 1 + 4 = 5, which shows the name and description columns but
    /// not CatalogueName.
    /// </summary>
    [Flags()]
    public enum REXRegionalSettingsCatalogueControlColumnsType
    {
      Name = 1,
      CatalogueName = 2,
      Description = 4,
    }

    /// <summary>
    /// Passed by ref like REXManagerHandler, so a handler can replace the event-args object that
    /// the raiser sees afterwards.
    /// </summary>
    public delegate void REXUnitsCategorySettingsHandler(object sender, ref REXUnitsCategorySettingsEventArgs e);

    /// <summary>
    /// Starts at 1, so 0 is not a named system. Undefined is an explicit member with value 3.
    /// </summary>
    public enum REXUnitsSystemType
    {
      Imperial = 1,
      Metric = 2,
      Undefined = 3,
    }
    public enum REXUnitsDisplayTypes
    {
      Text,
      Decimal,
      ImperialFractionalInches,
      ImperialFractionalFeetInches,
    }

    /// <summary>
    /// Zero-based with no explicit values, so inserting a member anywhere but the end renumbers
    /// every member after it. Names are grouped by a category prefix such as Dimensions_, Forces_
    /// or Cost_.
    /// </summary>
    public enum EUnitType
    {
      Dimensions_Length,
      Dimensions_Angle,
      Dimensions_SectionDim,
      Dimensions_StructureDim,
      Dimensions_SectionChar,
      Dimensions_SectionDiam,
      Dimensions_Displacement,
      Dimensions_SecDimDistLen,
      Dimensions_DispDistLen,
      Dimensions_AngleLen,
      Dimensions_ConnectionDim,
      Dimensions_CoverChar,
      Dimensions_Spacing,
      Dimensions_Station,
      Dimensions_Elevation,
      Dimensions_Coordinate,
      Dimensions_Rotation,
      Dimensions_BarDiameter,
      Dimensions_CrackWidth,
      Geometry_Surface,
      Geometry_Volume,
      Geometry_SectionArea,
      Geometry_SectionModulus,
      Geometry_MomentOfInertia,
      Geometry_WarpingConstant,
      Geometry_AreaDistLen,
      Forces_Force,
      Forces_ForceDistLen,
      Forces_ForceDistSurf,
      Forces_ForceDistVol,
      Forces_SurfForce,
      Forces_Moment,
      Forces_Stress,
      Forces_Pressure,
      Forces_MomentDistLen,
      MassWeight_Mass,
      MassWeight_Weight,
      MassWeight_MassDens,
      MassWeight_MassDistLen,
      MassWeight_WeightDistLen,
      Time_Time,
      Time_Speed,
      Time_Accel,
      Time_Flux,
      Time_Frequency,
      Time_FrequencyPolar,
      Time_SpeedPolar,
      Time_AccelPolar,
      Time_StructuralVelocity,
      Energy_Energy,
      Energy_Power,
      Energy_PowerTime,
      Energy_PowerFlux,
      Energy_ImpactRes,
      Temperature_Temp,
      Temperature_TempGradient,
      Other_Percent,
      Other_Coefficient,
      Other_Number,
      Other_Text,
      Cost_CostTimeWork,
      Cost_CostTimeMachine,
      Cost_CostCurr,
      Cost_CostCurrDivLen,
      Cost_CostCurrDivArea,
      Cost_CostCurrDivVol,
      Cost_CostCurrDivMass,
      Cost_CostCurrDivTimeWork,
      Cost_CostCurrDivTimeMachine,
      Reinforcement_ReinforcementArea,
      Reinforcement_ReinforcementAreaDisLen,
    }
}

namespace REX.Common.XML
{
      /// <summary>
      /// Declared without an access modifier, so this struct and the ones below are internal to
      /// their assembly. The values are const and are compiled into each using method, so changing
      /// one requires rebuilding the code that reads it.
      /// </summary>
      struct ProductTags
      {
        public const string PRODUCT = "REXProduct";
        public const string OBJECT = "Object";
        public const string TYPE = "Type";
        public const string ASSEMBLY = "Assembly";
        public const string COM = "COM";
        public const string LIBRARY = "Library";
        public const string CLASS = "Class";
        public const string NAME = "Name";
        public const string ICON = "Icon";
        public const string ABOUT = "About";
        public const string INFO = "Information";
        public const string URL = "URL";
        public const string DATA = "Data";
      }

      /// <summary>
      /// XML names are case-sensitive, so these strings must match the documents exactly. Note
      /// "LCID" is uppercase while the others are lowercase.
      /// </summary>
      struct SettingsTags
      {
        public const string SETTINGS = "settings";
        public const string LANGUAGES = "languages";
        public const string REGIONALS = "regionals";
        public const string CONTROL = "control";
        public const string CONTEXT = "context";
        public const string AVERSION = "version";

        public const string AREGIONAL = "regional";
        public const string ACOUNTRY = "country";
        public const string ALANGUAGE = "language";
        public const string ACOUNTRYCODE = "countrycode";
        public const string ALIST = "list";

        public const string ANAME = "name";
        public const string ALCID = "LCID";
        public const string ASUPPORTED = "supported";
        public const string AOPTIONLIST = "optionlist";
      }
      /// <summary>
      /// Holds the element, attribute and value spellings used for units data. Each string must
      /// match the XML character for character, including case.
      /// </summary>
      struct UnitsTags
      {
        public const string SYSTEMS = "systems";
        public const string SYSTEM = "system";
        public const string UNITGROUPS = "unitgroups";
        public const string UNITGROUP = "unitgroup";
        public const string CONVERSION = "conversion";
        public const string UNIT = "unit";
        public const string UNITS = "units";
        public const string CATEGORIES = "categories";
        public const string CATEGORYGROUP = "categorygroup";
        public const string CATEGORY = "category";
        public const string DEFINITION = "definition";
        public const string UNITSET = "unitset";
        public const string OPERATOR = "operator";
        public const string DISPLAY = "display";
        public const string TYPES = "types";
        public const string ENGEENERING = "engeenering";
        public const string FORMAT = "format";
        public const string SETTINGS = "settings";
        public const string CONTEXT = "context";
        
        public const string FORMULA_VAL = "%x";

        public const string ANAME = "name";
        public const string ADATA = "data";
        public const string AUSES = "uses";
        public const string ASYSTEM = "system"; 
        public const string ADISPLAYSYSTEM = "display_system";
        public const string ATOSYSTEM = "tosystem";
        public const string ACOEFFICIENT = "coefficient";
        public const string AFORMULA = "formula";
        public const string AREVFORMULA = "revformula";
        public const string ADISPLAY = "display";
        public const string ATYPE = "type";
        public const string APRECISION = "precision";
        public const string AEXPONENTIAL = "exponential";
        public const string AID = "id";
        public const string AIDVALUE = "idvalue";
        public const string AGROUP = "group";
        public const string AUNIT = "unit";
        public const string APOWER = "power";
        public const string ATOPOWER = "topower";
        public const string ADEFINITION = "definition";
        public const string AINTERFACE = "interface";

        public const string VDECIMAL = "decimal";
        public const string VIFI = "imperial_fractional_inches";
        public const string VIFFI = "imperial_fractional_feet_inches";
        public const string VTEXT = "text";
      }
      /// <summary>
      /// Boolean strings here are lowercase "true" and "false". A case-sensitive comparison against
      /// them rejects "True".
      /// </summary>
      struct RobotOffice
      {
        public const string ROXML = "ROXML";

        public const string ATRUE = "true";
        public const string AFALSE = "false";

      }
}

namespace Autodesk.REX.Framework
{

    /// <summary>
    /// A struct holding references. Copying it copies the Data reference, so copies share one
    /// dictionary, and an edit through one copy is seen through the others. Data is null until
    /// assigned.
    /// </summary>
    public struct REXProductData
    {
      public string About;
      public string Icon;
      public string URL;
      public REXProductObject Object;
      public Dictionary<string, string> Data;
      public string Information;
    }

    public struct REXProductObject
    {
      public REXProductObjectType Type;
      public string Library;
      public string Class;
    }

    /// <summary>
    /// Every array and object field defaults to null in a new or default-constructed value.
    /// </summary>
    public struct REXProduct
    {
      public REXInterfaceType Type;
      public string Name;
      public object[] Objects;
      public string[] Data;
      public string[] Resources;
      public object Product;
    }

    /// <summary>
    /// Units is a method, not a property, so callers write Units().
    /// </summary>
    public interface IREXPreferences
    {
      IREXSystem System
      {
        get;
        set;
      }

      IREXUnits Units();
    }

    public interface IREXPreferences2
    {
      IREXRegionalSettings RegionalSettings
      {
        get;
      }

    }

    /// <summary>
    /// Modal and Create take the context by ref, so an implementer can replace the caller's
    /// REXApplicationContext variable.
    /// </summary>
    public interface IREXApplication
    {
      bool Modal(ref REXApplicationContext AppContext);

      bool Create(ref REXApplicationContext AppContext);

      bool Show();

      void Close();

      object Control();

      object Event(ref REXEvent EventStruct);

      object Command(ref REXCommand CommandStruct);
    }

    
    /// <summary>
    /// Overloads the base Modal and Create with a different context type. An implementer supplies
    /// both the REXApplicationContext and the REXContext versions.
    /// </summary>
    public interface IREXApplication2 : IREXApplication
    {
      bool Modal(ref REXContext AppContext);

      bool Create(ref REXContext AppContext);
    }

    
    /// <summary>
    /// Adds by-value REXContext versions beside the by-ref ones. C# treats ref and value parameters
    /// as different signatures, so a call needs the ref keyword to reach the IREXApplication2
    /// version.
    /// </summary>
    public interface IREXApplication3 : IREXApplication, IREXApplication2
    {
      new bool Modal(REXContext AppContext);

      new bool Create(REXContext AppContext);
    }


    /// <summary>
    /// An implementer provides everything from IREXApplication, IREXApplication2 and
    /// IREXApplication3, plus these two members.
    /// </summary>
    public interface IREXApplication4 : IREXApplication, IREXApplication2, IREXApplication3
    {
      object GetService();

      Guid GetUniqueId();
    }

    /// <summary>
    /// Most conversions come in pairs with and without a Power argument, and the Interface and Base
    /// calls take the target as either a REXInterfaceType or an interface name string. Base alone
    /// has six overloads.
    /// </summary>
    public interface IREXUnits
    {
      REXUnitsSystemType UnitsSystem
      {
        get;
        set;
      }

      REXUnitsSettings Settings
      {
        get;
      }

      string DecimalSeparatorConversion
      {
        get;
      }

      string DecimalSeparatorDisplay
      {
        get;
      }

      double Display(double BaseValue, string CategoryName);

      double Display(double BaseValue, string CategoryName, double Power);

      double Base(double DisplayValue, string CategoryName);

      double Base(double DisplayValue, string CategoryName, double Power);

      double Interface(double BaseValue, string CategoryName, REXInterfaceType InterfaceType);

      double Interface(double BaseValue, string CategoryName, double Power, REXInterfaceType InterfaceType);

      double Interface(double BaseValue, string CategoryName, string InterfaceName);

      double Interface(double BaseValue, string CategoryName, double Power, string InterfaceName);

      double Base(double InterfaceValue, string CategoryName, REXInterfaceType InterfaceType);

      double Base(double InterfaceValue, string CategoryName, double Power, REXInterfaceType InterfaceType);

      double Base(double InterfaceValue, string CategoryName, string InterfaceName);

      double Base(double InterfaceValue, string CategoryName, double Power, string InterfaceName);

      double Calculate(double Value, double Power, string CategoryName, string FromDefinition, string ToDefinition);

      double Calculate(double Value, double Power, string FromDefinition, string ToDefinition);

      double CalculateToBase(double Value, double Power, string FromDefinition);

      double CalculateFromBase(double Value, double Power, string ToDefinition);

      double CalculateToBase(double Value, double Power, string CategoryName, string FromDefinition);

      double CalculateFromBase(double Value, double Power, string CategoryName, string ToDefinition);

      string DisplayName(string CategoryName);

      string BaseName(string CategoryName);

      string FormatDisplayValue(string CategoryName, double Value);

      string FormatDisplayValue(string CategoryName, double Value, double Power);

      double Precision(string CategoryName);

      double Precision(string CategoryName, double Power);

      bool Exponential(string CategoryName);

      REXUnitsDisplayTypes DisplayType(string CategoryName);

      string DisplayName(string CategoryName, double Power);

      string BaseName(string CategoryName, double Power);

      bool SetPrecision(string CategoryName, double Precision);

      bool SetExponential(string CategoryName, bool Exponential);

      bool SetDisplayName(string CategoryName, string Definition);

      bool SetDisplayType(string CategoryName, REXUnitsDisplayTypes DisplayType);

      bool SetCategories(string PathXML, string InterfaceName);

      bool SetCategories(REXInterfaceType InterfaceType);

      bool SetCategories(string InterfaceName);
      /// <summary>
      /// Uses the ref-argument delegate, so a subscriber can replace the
      /// REXUnitsCategorySettingsEventArgs the raiser reads back.
      /// </summary>
      event REXUnitsCategorySettingsHandler CategoryEventHandler;
    }

    public interface IREXUnits2 : IREXUnits
    {
      string DisplayName(string CategoryName, bool ForceReturn);

      string DisplayName(string CategoryName, double Power, bool ForceReturn);

      REXUnitsSystemType DisplayUnitSystem(string CategoryName);

      string GetExternalUnitId(string CategoryName);

    }



    public interface IREXEngine
    {
      REXPresentationTechnologyType PresentationTechnology
      {
        get;
        set;
      }

      IREXPreferences Preferences
      {
        get;
      }

      IREXSystem System
      {
        get;
      }

    }

    /// <summary>
    /// Only getters plus Run. An implementer exposes fixed metadata and reports the outcome of Run
    /// as a REXResultType.
    /// </summary>
    public interface IREXExtensionModule
    {
      string Name
      {
        get;
      }

      string Description
      {
        get;
      }

      string FullDescription
      {
        get;
      }

      string CategoryName
      {
        get;
      }

      string CategoryDescription
      {
        get;
      }

      string ImageLargePath
      {
        get;
      }
      string ImagePath
      {
        get;
      }
      long ImageLarge
      {
        get;
      }

      long Image
      {
        get;
      }

      string VersionName
      {
        get;
      }

      string ProductContextName
      {
        get;
      }

      Version Version
      {
        get;
      }

      string FullPath
      {
        get;
      }

      bool IsExternal
      {
        get;
      }

      REXResultType Run(string Context);

    }

    public interface IREXLicenseService
    {
      void Refresh();

      void Initialize();

      void UnInitialize();

      REXLevel Level(string id);

      /// <summary>
      /// The window handle is passed as a long.
      /// </summary>
      bool About(long hWnd, string BitmapPath, string TrademarksFilePath, int Language);
    }

    /// <summary>
    /// Extends IDisposable, so a loader can sit in a using block. Init receives root by ref and may
    /// replace it. Both Init and Run return an int status rather than a bool.
    /// </summary>
    public interface IREXLoader : IDisposable
    {
      int Init(ref object root, long appHWND, string appName);

      int Run(string name, string context);
    }

    public interface IREXLocalCommon
    {

      IREXLocalRegionalSettings RegionalSettings
      {
        get;
      }

    }

    public interface IREXLocalCommon2 : IREXLocalCommon
    {
      IREXLicenseService LicenseService
      {
        get;
      }
    }

    public interface IREXLocalRegionalSettings
    {

      bool SetDataBasePath(ref REXDatabase DataBase);
    }

    /// <summary>
    /// Adds by-value overloads beside the inherited ref version. Calls without the ref keyword
    /// reach one of the new overloads, depending on the argument type.
    /// </summary>
    public interface IREXLocalRegionalSettings2: IREXLocalRegionalSettings
    {
      bool SetDataBasePath(REXDatabase DataBase);
      bool SetDataBasePath(REXCatalogue Catalogue);
      bool SetDataBasePath(REXCatalogues Catalogues);
      bool ValidateDataBase(REXDatabase DataBase, REXCatalogue Catalogue);
    }

    public interface IREXProgress
    {
      //events
      event REXProgressEventHandler ProgressEventHandler;

      void ConnectExternal(object ProgressBar, object HeaderLabel, object Label);

      string Header
      {
        get;
        set;
      }

      void Hide();


      int Position
      {
        get;
        set;
      }

      void Show(object Parent);

      void Show(int Steps);

      void Show(object Parent, int Steps);

      void Step(string Text);

      void Step(string Header, string Text);

      void Step();

      void StepBack(string Header, string Text);

      void StepBack(string Text);

      void StepBack();

      int Steps
      {
        get;
        set;
      }

      string Text
      {
        get;
        set;
      }

      /// <summary>
      /// Typed as long, not REXProgressButtons, so values need a cast:
      /// (long)REXProgressButtons.Break is 1.
      /// </summary>
      long Buttons
      {
        get;
        set;
      }
    }
    public interface IREXProgress2:IREXProgress
    {
      void SetButtonText(long Button, string Text);
    }

    public interface IREXProgressThread
    {
      event REXProgressEventHandler ProgressEventHandler;

      void Run();
    }

    /// <summary>
    /// Save and Load come in two forms that differ only by ref. Save(ref data) and Load(ref data)
    /// use a string held in memory, while the same call without ref binds to the FullPath overload
    /// and treats the string as a file path.
    /// </summary>
    public interface IREXRegionalSettings
    {
      IREXRegionalSettings NewInstance
      {
        get;
      }

      REXCatalogues Catalogues
      {
        get;
      }

      REXRegional Selected
      {
        get;
      }

      IREXRegionalSettingsForm Form
      {
        get;
      }

      List<REXRegional> Regionals
      {
        get;
      }

      bool Save(ref string Data);

      bool Load(ref string Data);
      bool Save(string FullPath);
      bool Load(string FullPath);


      bool SaveDefaults();
      bool LoadDefaults();
      bool ResetToBuildIn();

      object GetData(string Name);
    }

    public interface IREXRegionalSettings2:IREXRegionalSettings
    {
      IREXRegionalSettingsCatalogueControl NewControl
      {
        get;
      }
    }
    public interface IREXRegionalSettings3:IREXRegionalSettings2
    {
      REXDMUData DMU
      {
        get;
      }
    }

    /// <summary>
    /// Catalogue is typed as REXCatalogues.KnownNames, and the control's Options and Columns take
    /// the combinable flag enums defined above.
    /// </summary>
    public interface IREXRegionalSettingsCatalogueControl
    {
      object CatalogueControl
      {
        get;
      }

      void Setup();

      string CatalogueName
      {
        get;
        set;
      }

      string RegionName
      {
        get;
        set;
      }

      REXCatalogues.KnownNames Catalogue
      {
        get;
        set;
      }

      event REXRegionalSettingsCatalogueControlEvent Event;

      List<string> Filter
      {
        get;
        set;
      }

      List<string> List
      {
          get;
          set;
      }

      List<REXDatabase> GetDatabases();
      
      REXRegionalSettingsCatalogueControlOptionsType Options
      {
        get;
        set;
      }

      REXRegionalSettingsCatalogueControlColumnsType Columns
      {
        get;
        set;
      }

    }

    public interface IREXRegionalSettingsForm
    {
      REXDialogResult ShowDialog();

      REXDialogResult ShowDialog(object ParentWindow);

      event REXRegionalSettingsFormEventHandler Event;

    }

    public interface IREXSystem
    {
      REXContext Context
      {
        get;
        set;
      }

      IREXSystemModules Modules
      {
        get;
      }

      IREXSystemTools Tools
      {
        get;
      }

      IREXSystemResources Resources
      {
        get;
      }

      IREXSystemErrors Errors
      {
        get;
      }

    }

    /// <summary>
    /// With four arguments, a REXErrorLevel in the last position picks the Level overload, since
    /// the enum is an exact match. Any other value picks the ErrorImage overload through object.
    /// </summary>
    public interface IREXSystemErrors
    {
      void AddError(string Name, string Description, object Tag);

      void AddError(string Name, string Description, object Tag, object ErrorImage);

      void AddError(string Name, string Description, object Tag, REXErrorLevel Level);

      object GetTag(string Name);

      string GetDescription(string Name);

      void Clear();

      int Count
      {
        get;
      }

      bool Is
      {
        get;
      }

      string Caption
      {
        get;
        set;
      }

      void Show(bool Modal, object Parent);

      void Close();

      REXErrorContext Context
      {
        get;
        set;
      }
      event REXErrorsEventHandler ErrorsEventHandler;
    }

    public interface IREXSystemErrors2:IREXSystemErrors
    {
      string Information
      {
        get;
        set;
      }

      bool OneErrorAsMessageBox
      {
        get;
        set;
      }

    }

    public interface IREXSystemErrors3 : IREXSystemErrors2
    {
      IREXSystemErrors3 CreateNewInstance();
    }
    /// <summary>
    /// Through an IREXSystemErrors4 reference, C# uses an applicable method from the more derived
    /// interface ahead of the base ones. So AddError(name, description, "text",
    /// REXErrorLevel.Error) binds to the Source overload, with the level boxed as Tag. Reaching a
    /// base overload needs an object-typed third argument or an IREXSystemErrors-typed reference.
    /// </summary>
    public interface IREXSystemErrors4 : IREXSystemErrors3
    {
      void AddError(string Source, string Name, string Description, object Tag);

      void AddError(string Source, string Name, string Description, object Tag, object ErrorImage);

      void AddError(string Source, string Name, string Description, object Tag, REXErrorLevel Level);

      void RemoveError(string Name);

      void Clear(string Source);

      bool IsError(string Source);
    }


    public interface IREXSystemModules
    {
      REXLevel Level(string Name);

      void Help(string Name, long Context);

      void About(string Name);
    }

    public interface IREXSystemResources
    {
      string Text(string Name);

      object Image(string Name);

      object Icon(string Name);

      object EngineIcon();

      object EngineIcon(string Name);
    }

    /// <summary>
    /// Declares Progress and Prograss, and PrograssThread and ProgressThread, as separate members.
    /// An implementer must supply every one of them.
    /// </summary>
    public interface IREXSystemTools
    {
      IREXProgress Progress
      {
        get;
      }

      IREXProgress Prograss
      {
        get;
      }

      IREXProgress ProgressTask
      {
        get;
      }

      IREXProgressThread PrograssThread
      {
        get;
      }
      IREXProgressThread ProgressThread
      {
        get;
      }

    }

    /// <summary>
    /// Run returns a REXResultType. ManagerEvent uses REXManagerHandler, whose ref argument lets
    /// subscribers replace the event args.
    /// </summary>
    public interface IREXManager2 : IREXManager
    {
    
      REXResultType Run(REXContext context);

      event REXManagerHandler ManagerEvent;
    }
    public interface IREXDynamicUpdateManager
    {

      /// <summary>
      /// Returns the per-extension dictionary and also reports the global switch through the out
      /// parameter, which every implementation must assign before returning.
      /// </summary>
      Dictionary<string, bool> GetDynamicUpdateSettings(out bool enableDynamicUpdate);
      void SetDynamicUpdateSettings(Dictionary<string, bool> extensionsSettings, bool enableDynamicUpdate);

      Dictionary<string, string> UpdaterModules { get; }
    }

    public interface IREXAsyncCommand
    {
      void RunCmd();
      void CmdFailed();
      void CmdCancelled();
      void CmdWillStart();
      void CmdEnded();
      void CmdEndedDirect();
    }

}
