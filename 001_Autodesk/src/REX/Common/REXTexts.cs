/*
 * Names message resource keys as constants and fetches their localized text through an IREXSystem.
 * GetSystemText passes a key such as REXLevelLow to System.Resources.Text and returns its result.
 */
using System;

namespace REX.Common
{
	internal static class REXTexts
	{
		public const string REXRSAProtectionFail = "REXRSAProtectionFail";
		public const string REXMainContextBadVersion = "REXMainContextBadVersion";
		public const string REXMainContextNotSupported = "REXMainContextNotSupported";
		public const string REXProgressLoad = "REXProgressLoad";
		public const string REXParametersBinding = "REXParametersBinding";
		public const string REXMessageNewerExtensionData = "REXMessageNewerExtensionData";
		public const string REXLevelLow = "REXLevelLow";
		public const string REXLevelHi = "REXLevelHi";
		public const string REXLevelFree = "REXLevelFree";
		public const string REXInitialization = "REXInitialization";
		public const string REXFileFilter = "REXFileFilter";
		public const string REXErrorFileFilter = "REXErrorFileFilter";

		public static String GetSystemText(Autodesk.REX.Framework.IREXSystem System, string TextName)
		{
			// Here System is the parameter, which hides the System namespace, so System.Resources
			// is that object's Resources member.
			return System.Resources.Text(TextName);
		}
	};
}
