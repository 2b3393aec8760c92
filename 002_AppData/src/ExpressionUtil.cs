using System;
using System.Data;
using System.Globalization;

namespace App.Data
{
	/// <summary>
	/// Tests and conversions of field values.
	/// </summary>
	internal class ExpressionUtil
	{
		private ExpressionUtil() {}

		/// <summary>True for null and DBNull.</summary>
		internal static bool IsNull(object value)
		{
			return value == null || value == DBNull.Value;
		}

		/// <summary>True for null, DBNull and the empty string.</summary>
		internal static bool IsEmpty(object value)
		{
			if (IsNull(value))
				return true;
			string s = value as string;
			return s != null && s.Length == 0;
		}

		internal static bool IsNullOrEmpty(string value)
		{
			return value == null || value.Length == 0;
		}

		/// <summary>The value a field of the type has when it holds nothing: the type's default, null for reference types.</summary>
		internal static object GetDefaultValue(Type type)
		{
			if (type != null && type.IsValueType)
				return Activator.CreateInstance(type);
			return null;
		}

		/// <summary>
		/// Converts the value to the type with the culture; null and DBNull stay as they are.
		/// A value that cannot be converted throws.
		/// </summary>
		internal static void CheckType(ref object value, Type type, CultureInfo culture)
		{
			if (IsNull(value) || type == null || type.IsInstanceOfType(value))
				return;
			if (type.IsEnum)
				value = Enum.ToObject(type, value);
			else if (type == typeof(Guid))
				value = new Guid(Convert.ToString(value, culture));
			else
				value = Convert.ChangeType(value, type, culture);
		}
	}

	/// <summary>
	/// Maps the row states and versions of System.Data to the layer's own enums and back.
	/// </summary>
	internal class StateMapper
	{
		private StateMapper() {}

		internal static DataRowStateEnum ToRowState(DataRowState state)
		{
			return (DataRowStateEnum)(int)state;
		}

		internal static DataRowVersion ToDataRowVersion(DataRowVersionEnum version)
		{
			return (DataRowVersion)(int)version;
		}
	}
}
