using System;
using System.Collections;

namespace App.Data
{
	/// <summary>
	/// The findings of a check of a schema: message codes (CheckCodes) and, at the same
	/// index, the argument each message is formatted with (Consts.FormatWarning).
	/// </summary>
	internal class SchemaChecker
	{
		private ArrayList codes = new ArrayList();
		private ArrayList arguments = new ArrayList();

		internal ArrayList Codes
		{
			get { return codes; }
		}

		internal ArrayList Arguments
		{
			get { return arguments; }
		}

		internal void Add(int code, object argument)
		{
			codes.Add(code);
			arguments.Add(argument);
		}
	}

	/// <summary>
	/// The codes of the schema check messages: a code is the position of its text in
	/// Consts.VerificationMessages. The SchemaKindCode values are the codes of the lines that
	/// start each part of the report (Consts.MapSchemaKind).
	/// </summary>
	internal class CheckCodes
	{
		private CheckCodes() {}

		internal static readonly int[] MessageCodes = MakeCodes(72);

		/// <summary>"Verifying..."</summary>
		internal static readonly int SchemaKindCode0 = 0;
		/// <summary>The first warning: codes from here on are warnings.</summary>
		internal static readonly int SchemaKindCode2Start = 59;
		/// <summary>"Table: {0}"</summary>
		internal static readonly int SchemaKindCode3 = 1;
		/// <summary>"DataSet: {0}"</summary>
		internal static readonly int SchemaKindCode4 = 28;
		/// <summary>"Relation: {0}"</summary>
		internal static readonly int SchemaKindCode5 = 43;
		/// <summary>"Connection: {0}"</summary>
		internal static readonly int SchemaKindCode6 = 55;
		/// <summary>"Total {0} error(s), {1} warning(s)"</summary>
		internal static readonly int SchemaKindCode7 = 71;

		private static int[] MakeCodes(int count)
		{
			int[] codes = new int[count];
			for (int i = 0; i < count; i++)
				codes[i] = i;
			return codes;
		}
	}
}
