using System;
using System.Globalization;
using System.ComponentModel;

namespace C1.Win.C1Spell
{
	/// <summary>
	/// Abstract base class that simplifies TypeConverters.
	/// </summary>
	public abstract class BaseTypeConverter : ExpandableObjectConverter
	{
		/// <summary>
		/// Override this method to convert from string to object.
		/// </summary>
		protected abstract object ObjFromString(string str);

		/// <summary>
		/// Override this method to convert from object to string.
		/// </summary>
		protected abstract string StringFromObj(object o);

		/// <summary>
		/// This overridden method passes string conversions to the appropriate method.
		/// </summary>
		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
		{
			// Strings are accepted in both directions; every other type is left to
			// ExpandableObjectConverter, which also lets a property grid expand the
			// sub-properties.
			return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
		}

		/// <summary>
		/// This overridden method passes string conversions to the appropriate method.
		/// </summary>
		public override bool CanConvertTo(ITypeDescriptorContext context, Type type)
		{
			return type == typeof(string) || base.CanConvertTo(context, type);
		}

		/// <summary>
		/// This overridden method passes string conversions to the appropriate method.
		/// </summary>
		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
		{
			// The culture is not passed on, so each subclass picks its own. DialogProperty uses
			// the invariant culture.
			if( value is string )
			{
				return ObjFromString((string)value);
			}
			return base.ConvertFrom(context, culture, value);
		}

		/// <summary>
		/// This overridden method passes string conversions to the appropriate method.
		/// </summary>
		public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type type)
		{
			if( type == typeof(string) )
			{
				// The value reaches the subclass unchecked, including null.
				return StringFromObj(value);
			}
			return base.ConvertTo(context, culture, value, type);
		}
	}
}
