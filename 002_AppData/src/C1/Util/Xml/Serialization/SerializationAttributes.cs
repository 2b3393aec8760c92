using System;

namespace C1.Util.Xml.Serialization
{
	/// <summary>
	/// Names the type of the items of a collection member, so that Serializer knows what to
	/// create for each item element when the collection does not encode item types itself.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
	internal class CollectionElementTypeAttribute : Attribute
	{
		private Type _elementType;

		public CollectionElementTypeAttribute(Type elementType)
		{
			_elementType = elementType;
		}

		public Type ElementType
		{
			get {return _elementType;}
		}
	}

	/// <summary>
	/// How Serializer writes the type of a member's value.
	/// </summary>
	internal enum TypeSerialization
	{
		/// <summary>
		/// The value is written inside the member element under the type tag that the owning
		/// object gives through IMemberTypeEncoder, so the member can hold any of the encoded types.
		/// </summary>
		Custom
	}

	/// <summary>
	/// Marks a member whose value type is written as Serializer's TypeSerialization says.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
	internal class TypeSerializationAttribute : Attribute
	{
		private TypeSerialization _typeSerialization;

		public TypeSerializationAttribute(TypeSerialization typeSerialization)
		{
			_typeSerialization = typeSerialization;
		}

		public TypeSerialization TypeSerialization
		{
			get {return _typeSerialization;}
		}
	}

	/// <summary>
	/// Names the side ("Parent", "Child", "Table") whose objects a reference member chooses from.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property)]
	internal class LookupSourceAttribute : Attribute
	{
		private string _source;

		public LookupSourceAttribute(string source)
		{
			_source = source;
		}

		public string Source
		{
			get {return _source;}
		}
	}
}
