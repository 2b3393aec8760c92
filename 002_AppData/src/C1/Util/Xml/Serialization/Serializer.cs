using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace C1.Util.Xml.Serialization
{
	/// <summary>
	/// Writes an object to XML and reads it back, driven by the attributes its members carry.
	/// The object is an element named after its type. A public member with a getter and a setter,
	/// or a getter returning a collection, is written unless it is marked XmlIgnore or
	/// DesignerSerializationVisibility.Hidden, or is null or equal to its DefaultValue: as an
	/// attribute when marked XmlAttribute, otherwise as a child element named after the member.
	/// A collection element holds one element per item, named by the tag the collection gives as
	/// IMemberTypeEncoder, else by the item's type name; items are read back as the tag, the
	/// CollectionElementType or the collection's indexer type says, and added through the
	/// collection's own Add. A TypeSerialization.Custom member holds its value the same way,
	/// tagged by the owning object's IMemberTypeEncoder.
	/// References between objects are not written: the objects' AfterDeserialize methods restore
	/// them, called by their owners once the whole tree is read.
	/// </summary>
	internal class Serializer
	{
		private Hashtable _members = new Hashtable();

		public void Serialize(Stream stream, object o, XmlSerializerNamespaces namespaces)
		{
			XmlTextWriter writer;
			Serialize(stream, o, namespaces, out writer);
		}

		/// <summary>
		/// Writes o to the stream and hands out the writer, flushed and left open (closing it
		/// closes the stream). The callers give no namespaces, and none are written.
		/// </summary>
		public void Serialize(Stream stream, object o, XmlSerializerNamespaces namespaces, out XmlTextWriter writer)
		{
			// UTF-8 without a byte order mark, as the XML declaration says.
			writer = new XmlTextWriter(stream, new UTF8Encoding(false));
			writer.Formatting = Formatting.Indented;
			writer.WriteStartDocument();
			writer.WriteStartElement(o.GetType().Name);
			WriteMembers(writer, o);
			writer.WriteEndElement();
			writer.WriteEndDocument();
			writer.Flush();
		}

		/// <summary>
		/// Reads an object of the given type from the stream. Reading stops at the end of the root
		/// element, so anything after it in the stream is left unread. An element or attribute
		/// that names no member throws XmlException.
		/// </summary>
		public object Deserialize(Stream stream, Type type)
		{
			XmlTextReader reader = new XmlTextReader(stream);
			reader.MoveToContent();
			XmlElement root = (XmlElement)new XmlDocument().ReadNode(reader);
			if (root.LocalName != type.Name)
				throw Unknown("element", root.LocalName, "the document, which must hold " + type.Name);
			return ReadObject(root, type);
		}

		private void WriteObject(XmlTextWriter writer, string name, object o)
		{
			writer.WriteStartElement(name);
			WriteMembers(writer, o);
			writer.WriteEndElement();
		}

		private void WriteMembers(XmlTextWriter writer, object o)
		{
			ArrayList members = GetMembers(o.GetType());
			// Attributes must precede the child elements.
			foreach (Member m in members)
			{
				object value = m.GetValue(o);
				if (m.IsAttribute && !m.IsDefault(value))
					writer.WriteAttributeString(m.Name, ToText(value));
			}
			foreach (Member m in members)
			{
				object value = m.GetValue(o);
				if (m.IsAttribute || m.IsDefault(value))
					continue;
				if (m.IsCollection)
				{
					if (((ICollection)value).Count == 0)
						continue;
					writer.WriteStartElement(m.Name);
					foreach (object item in (IEnumerable)value)
						WriteObject(writer, Tag(item, value as IMemberTypeEncoder), item);
					writer.WriteEndElement();
				}
				else if (IsSimple(m.Type))
					writer.WriteElementString(m.Name, ToText(value));
				else if (m.IsCustom)
				{
					writer.WriteStartElement(m.Name);
					WriteObject(writer, Tag(value, o as IMemberTypeEncoder), value);
					writer.WriteEndElement();
				}
				else
					WriteObject(writer, m.Name, value);
			}
		}

		private object ReadObject(XmlElement element, Type type)
		{
			object o = Activator.CreateInstance(type, true);
			Hashtable members = new Hashtable();
			foreach (Member m in GetMembers(type))
				members[m.Name] = m;

			foreach (XmlAttribute attribute in element.Attributes)
			{
				if (attribute.Prefix == "xmlns" || attribute.Name == "xmlns")
					continue;
				Member m = (Member)members[attribute.LocalName];
				if (m == null || !m.IsAttribute)
					throw Unknown("attribute", attribute.LocalName, element.LocalName);
				m.SetValue(o, FromText(attribute.Value, m.Type));
			}

			foreach (XmlNode node in element.ChildNodes)
			{
				XmlElement child = node as XmlElement;
				if (child == null)
					continue;
				Member m = (Member)members[child.LocalName];
				if (m == null || m.IsAttribute)
					throw Unknown("element", child.LocalName, element.LocalName);
				if (m.IsCollection)
				{
					object collection = m.GetValue(o);
					if (collection == null)
					{
						collection = Activator.CreateInstance(m.Type, true);
						m.SetValue(o, collection);
					}
					foreach (XmlElement item in Elements(child))
						Add(collection, ReadObject(item, ItemType(item, m.ItemType, collection as IMemberTypeEncoder, child)));
				}
				else if (IsSimple(m.Type))
					m.SetValue(o, FromText(child.InnerText, m.Type));
				else if (m.IsCustom)
				{
					foreach (XmlElement item in Elements(child))
						m.SetValue(o, ReadObject(item, ItemType(item, m.Type, o as IMemberTypeEncoder, child)));
				}
				else
					m.SetValue(o, ReadObject(child, m.Type));
			}
			return o;
		}

		private static ArrayList Elements(XmlElement element)
		{
			ArrayList elements = new ArrayList();
			foreach (XmlNode node in element.ChildNodes)
			{
				if (node is XmlElement)
					elements.Add(node);
			}
			return elements;
		}

		/// <summary>
		/// The element name of a collection item or custom-typed value: the encoder's tag for its
		/// type if it has one, else the type's name.
		/// </summary>
		private static string Tag(object o, IMemberTypeEncoder encoder)
		{
			string tag = (encoder == null) ? null : encoder.TypeToString(o);
			return (tag != null) ? tag : o.GetType().Name;
		}

		/// <summary>
		/// The type to create for an item element: the encoder's type for the tag, else the
		/// declared type or a type of that name deriving from it in the declared type's assembly.
		/// </summary>
		private static Type ItemType(XmlElement item, Type declaredType, IMemberTypeEncoder encoder, XmlElement owner)
		{
			Type type = (encoder == null) ? null : encoder.StringToType(item.LocalName);
			if (type != null)
				return type;
			if (item.LocalName == declaredType.Name)
				return declaredType;
			foreach (Type t in declaredType.Assembly.GetTypes())
			{
				if (t.Name == item.LocalName && declaredType.IsAssignableFrom(t) && !t.IsAbstract)
					return t;
			}
			throw Unknown("element", item.LocalName, owner.LocalName);
		}

		/// <summary>
		/// Adds through the collection's public Add taking the item, which ties the item to its
		/// owner, else through IList.Add.
		/// </summary>
		private static void Add(object collection, object item)
		{
			MethodInfo add = collection.GetType().GetMethod("Add", new Type[] {item.GetType()});
			if (add != null)
				add.Invoke(collection, new object[] {item});
			else
				((IList)collection).Add(item);
		}

		private static XmlException Unknown(string kind, string name, string owner)
		{
			return new XmlException(String.Format("Unknown {0} '{1}' in {2}.", kind, name, owner));
		}

		private static bool IsSimple(Type type)
		{
			return type.IsPrimitive || type.IsEnum || type == typeof(string) || type == typeof(decimal) || type == typeof(DateTime);
		}

		private static string ToText(object value)
		{
			return TypeDescriptor.GetConverter(value.GetType()).ConvertToInvariantString(value);
		}

		private static object FromText(string text, Type type)
		{
			return TypeDescriptor.GetConverter(type).ConvertFromInvariantString(text);
		}

		private ArrayList GetMembers(Type type)
		{
			ArrayList members = (ArrayList)_members[type];
			if (members != null)
				return members;
			members = new ArrayList();
			foreach (PropertyInfo p in type.GetProperties(BindingFlags.Public | BindingFlags.Instance))
			{
				if (p.GetIndexParameters().Length == 0 && p.GetGetMethod() != null)
					Member.AddTo(members, p, p.PropertyType, p.GetSetMethod() != null);
			}
			foreach (FieldInfo f in type.GetFields(BindingFlags.Public | BindingFlags.Instance))
			{
				if (!f.IsInitOnly)
					Member.AddTo(members, f, f.FieldType, true);
			}
			// Members declared in a base class come first, so that a name or key set in the base
			// is read before the settings of the derived class.
			ArrayList ordered = new ArrayList();
			for (int depth = 0; ordered.Count < members.Count; depth++)
			{
				foreach (Member m in members)
				{
					if (m.Depth == depth)
						ordered.Add(m);
				}
			}
			_members[type] = ordered;
			return ordered;
		}

		/// <summary>
		/// A serialized property or field with the attributes that steer it.
		/// </summary>
		private class Member
		{
			private MemberInfo _info;
			private DefaultValueAttribute _default;
			public Type Type;
			public bool IsAttribute;
			public bool IsCollection;
			public bool IsCustom;
			public Type ItemType;
			public int Depth;

			public static void AddTo(ArrayList members, MemberInfo info, Type type, bool canSet)
			{
				DesignerSerializationVisibilityAttribute visibility = (DesignerSerializationVisibilityAttribute)
					Attribute.GetCustomAttribute(info, typeof(DesignerSerializationVisibilityAttribute), true);
				if ((visibility != null && visibility.Visibility == DesignerSerializationVisibility.Hidden)
					|| Attribute.IsDefined(info, typeof(XmlIgnoreAttribute), true))
					return;
				bool isCollection = typeof(ICollection).IsAssignableFrom(type);
				if (!canSet && !isCollection)
					return;

				Member m = new Member();
				m._info = info;
				PropertyInfo p = info as PropertyInfo;
				for (Type t = (p != null) ? p.GetGetMethod().GetBaseDefinition().DeclaringType : info.DeclaringType; t.BaseType != null; t = t.BaseType)
					m.Depth++;
				m.Type = type;
				m.IsCollection = isCollection;
				m._default = (DefaultValueAttribute)Attribute.GetCustomAttribute(info, typeof(DefaultValueAttribute), true);
				m.IsAttribute = Attribute.IsDefined(info, typeof(XmlAttributeAttribute), true);
				m.IsCustom = Attribute.IsDefined(info, typeof(TypeSerializationAttribute), true);
				CollectionElementTypeAttribute elementType = (CollectionElementTypeAttribute)
					Attribute.GetCustomAttribute(info, typeof(CollectionElementTypeAttribute), true);
				if (elementType != null)
					m.ItemType = elementType.ElementType;
				else if (isCollection)
				{
					// A typed collection names its item type through its int indexer.
					PropertyInfo indexer = type.GetProperty("Item", new Type[] {typeof(int)});
					m.ItemType = (indexer != null) ? indexer.PropertyType : typeof(object);
				}
				members.Add(m);
			}

			public string Name
			{
				get {return _info.Name;}
			}

			public bool IsDefault(object value)
			{
				return value == null || (_default != null && Object.Equals(_default.Value, value));
			}

			public object GetValue(object o)
			{
				PropertyInfo p = _info as PropertyInfo;
				return (p != null) ? p.GetValue(o, null) : ((FieldInfo)_info).GetValue(o);
			}

			public void SetValue(object o, object value)
			{
				PropertyInfo p = _info as PropertyInfo;
				if (p != null)
					p.SetValue(o, value, null);
				else
					((FieldInfo)_info).SetValue(o, value);
			}
		}
	}
}
