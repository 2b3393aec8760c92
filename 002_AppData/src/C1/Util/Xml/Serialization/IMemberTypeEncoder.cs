using System;

namespace C1.Util.Xml.Serialization
{
	/// <summary>
	/// Implemented by an object or a collection whose members or items can be of several types:
	/// Serializer writes each such value under the tag TypeToString gives and, on reading, creates
	/// the type StringToType returns for the tag.
	/// </summary>
	internal interface IMemberTypeEncoder
	{
		/// <summary>
		/// Returns the tag stored for the type of o, or null when the type has none.
		/// </summary>
		string TypeToString(object o);

		/// <summary>
		/// Returns the type stored under the tag str, or null when the tag is unknown.
		/// </summary>
		Type StringToType(string str);
	}

	/// <summary>
	/// Implements IMemberTypeEncoder over a table of pairs {type, tag}. A type may stand under
	/// several tags: all of them are read, and the first one listed is written.
	/// </summary>
	internal class MemberTypeEncoderHelper : IMemberTypeEncoder
	{
		private object[,] _pairs;

		public MemberTypeEncoderHelper(object[,] pairs)
		{
			_pairs = pairs;
		}

		public string TypeToString(object o)
		{
			Type type = o.GetType();
			for (int i = 0; i < _pairs.GetLength(0); i++)
			{
				if ((Type)_pairs[i, 0] == type)
					return (string)_pairs[i, 1];
			}
			return null;
		}

		public Type StringToType(string str)
		{
			for (int i = 0; i < _pairs.GetLength(0); i++)
			{
				if ((string)_pairs[i, 1] == str)
					return (Type)_pairs[i, 0];
			}
			return null;
		}
	}
}
