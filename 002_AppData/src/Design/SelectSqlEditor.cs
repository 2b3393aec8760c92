using System;
using System.Drawing.Design;

namespace App.Data.Design
{
	/// <summary>Edits the select command text of an SQL-based table.</summary>
	internal class SelectSqlEditor : UITypeEditor {}
}
