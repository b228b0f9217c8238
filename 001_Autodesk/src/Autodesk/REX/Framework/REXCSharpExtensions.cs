/*
 * Adds Set to Dictionary: it adds a missing key, or overwrites the value of an existing key.
 */
using System.Collections.Generic;
namespace Autodesk.REX.Framework
{
	public static class REXCSharpExtensions
	{
		public static void Set<TKey, TValue>(this Dictionary<TKey, TValue> source, TKey key, TValue value)
		{
			if (source.ContainsKey(key))
			{
				source[key] = value;
				return;
			}
			source.Add(key, value);
		}
	}
}
