/*
 * Converts a ConnectionCollection to and from an XML string by serializing this wrapper with the
 * Serializer. ToXmlString writes the wrapper, and FromXmlString reads one back and returns its
 * collection.
 */
using System;
using System.IO;
using System.Xml.Serialization;
using C1.Util.Localization;
using C1.Util.Xml.Serialization;
using App.Data.SchemaObjects;

namespace App.Data.InternalImpl
{
	public class SerializableConnections
	{
		private ConnectionCollection _connections;

		/// <summary>
		/// Creates an instance of the SerializableConnections object.
		/// </summary>
		/// <param name="connections">The connections to wrap.</param>
		public SerializableConnections(ConnectionCollection connections)
		{
			_connections = connections;
		}

		/// <summary>
		/// Default ctor, used in deserialization.
		/// </summary>
		public SerializableConnections()
		{
			// A wrapper built this way holds an empty collection with a null owner, not a null
			// field.
			_connections = new ConnectionCollection(null);
		}

		internal string ToXmlString()
		{
			// A null collection yields an empty string.
			if (_connections == null) return "";
			MemoryStream ms = new MemoryStream();
			Serializer serial = new Serializer();
			serial.Serialize(ms, this, null);
			// GetBuffer returns the whole allocated buffer, whose unused tail is zero bytes.
			MemoryStream ms2 = new MemoryStream(ms.GetBuffer());
			ms.Close();
			StreamReader reader = new StreamReader(ms2);
			// Strips the NUL characters that those zero bytes produce after the XML text.
			string s = reader.ReadToEnd().TrimEnd("\0".ToCharArray());
			reader.Close();
			ms2.Close();
			return s;
		}

		internal static ConnectionCollection FromXmlString(string s, Schema schema)
		{
			// Null or empty input gives null rather than an empty collection.
			if (s == null || s.Length == 0) return null;
			MemoryStream ms1 = new MemoryStream();
			StreamWriter writer = new StreamWriter(ms1);
			writer.Write(s);
			writer.Close();
			// Reads from the full buffer, so any zero padding after the written text is included.
			MemoryStream ms2 = new MemoryStream(ms1.GetBuffer());
			ms1.Close();
			Serializer serializer = new Serializer();
			SerializableConnections connections =
				(SerializableConnections)serializer.Deserialize(ms2, typeof(SerializableConnections));
			ms2.Close();
			if (connections == null) return null;
			return connections.ConnectionCollection;
		}

		/// <summary>
		/// Gets the connections wrapped by this SerializableConnections object.
		/// </summary>
		public ConnectionCollection ConnectionCollection
		{
			get {return _connections;}
		}
	}
}
