/*
 * Small reflection and utility helpers. They cast objects, test structs for their default value
 * and read a property's MaxLength attribute, where the generic overload looks up the property by
 * name on the runtime type and then uses the PropertyInfo overload. They also swap two values,
 * either through a getter/setter pair or by reference, and search registry subkeys depth-first for
 * a name.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.Linq;
using System.Reflection;
using Microsoft.Win32;

namespace BellaLin.Framework.Net5.Extensions
{
    public static class ClassExtensions
    {
	    public static T CastToType<T>(this object input) => (T) input;

	    /// <summary>
	    /// Compares with default(T), so for an int this returns true only when the value is 0.
	    /// </summary>
	    public static bool IsDefault<T>(this T value) where T : struct =>
		    value.Equals(default(T));

	    public static int? GetMaxLength<T>(this T @class, string propertyName)
		    where T : class
	    {
		    var property = @class
			    .GetType()
			    .GetProperty(propertyName);

		    // Returns null when the runtime type has no public property with that name.
		    return property == null ? null : property.GetMaxLength();
	    }

	    public static int? GetMaxLength(this PropertyInfo info)
	    {
		    // Inherited attributes count too, and only the first MaxLength attribute is read; the
		    // result is null when there is none.
		    return
			    (info.GetCustomAttributes(
				    typeof(MaxLengthAttribute), true).FirstOrDefault()
				    as MaxLengthAttribute)?.Length;
	    }

		public static void SwapProperty<TClass, TProperty>(
			TClass elementOne,
			TClass elementTwo,
			Func<TClass, TProperty> getter,
			Action<TClass, TProperty> setter)
		{
			if (elementOne == null) throw new ArgumentNullException("elementOne");
			if (elementTwo == null) throw new ArgumentNullException("elementTwo");

			// The first value is stored before it is overwritten, so both setters see the original
			// values.
			var temp = getter.Invoke(elementOne);
			setter.Invoke(elementOne, getter.Invoke(elementTwo));
			setter.Invoke(elementTwo, temp);
		}

		public static void Swap<T>(ref T elementOne, ref T elementTwo)
		{
			// When T is a value type these null checks never throw.
			if (elementOne == null) throw new ArgumentNullException("elementOne");
			if (elementTwo == null) throw new ArgumentNullException("elementTwo");

			var temp = elementOne;
			elementOne = elementTwo;
			elementTwo = temp;
		}

		public static RegistryKey SearchRegistryKey(
			this RegistryKey key, string searchText)
		{
			// Each subkey name is tested before its children, in the order GetSubKeyNames returns
			// them, and the first match wins.
			var subkeyNames = key.GetSubKeyNames();

			foreach (var name in subkeyNames)
			{
				var currentKey = key.OpenSubKey(name);
				if (name.Contains(searchText)) return key.OpenSubKey(name);
				// currentKey is null when OpenSubKey cannot open the key, and the null-conditional
				// call then skips that branch.
				var foundKey = currentKey?.SearchRegistryKey(searchText);
				if (foundKey != null) return foundKey;
			}

			return null;
		}
	}
}
