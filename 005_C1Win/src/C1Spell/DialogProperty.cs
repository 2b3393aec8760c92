using System;
using System.ComponentModel;
using System.Drawing;

namespace C1.Win.C1Spell
{
	/// <summary>
	/// Specifies UI properties of the dialog that are exposed as an object.
	/// </summary>
	[TypeConverter(typeof(DialogProperty.TypeConverter)), Serializable()]
	public class DialogProperty
	{
		private string strTitle;
		private Font uiFont;
		private Point ptLocation;

		/// <summary>
		/// Gets or sets the title of the dialog.
		/// </summary>
		public string Title
		{
			get{return strTitle;}
			set{strTitle = value;}
		}

		/// <summary>
		/// Gets or sets the font of the dialog.
		/// </summary>
		public System.Drawing.Font Font
		{
			get{return uiFont;}
			set{uiFont = value;}
		}

		/// <summary>
		/// Gets or sets the location of the dialog.
		/// </summary>
		public System.Drawing.Point Location
		{
			get{return this.ptLocation;}
			set{this.ptLocation = value;}
		}

		/// <summary>
		/// Provides a string type converter.
		/// </summary>
		public class TypeConverter : BaseTypeConverter
		{
			/// <summary>
			/// This overridden method converts an object to a string representation.
			/// </summary>
			protected override string StringFromObj(object o)
			{
				// TypeConverters are used by the design environment to record
				// the data needed to create a run time object. In this case, we want
				// to save the properties of this object out as a string.
				DialogProperty dp = (DialogProperty)o;
				// The default converters for Font and Point are used so each part is written in
				// the form those types read back.
				System.Drawing.FontConverter fc = (System.Drawing.FontConverter)TypeDescriptor.GetConverter(typeof(System.Drawing.Font));
				System.Drawing.PointConverter pc = (System.Drawing.PointConverter)TypeDescriptor.GetConverter(typeof(System.Drawing.Point));

				// The invariant culture keeps the stored text the same on every designer machine;
				// for example, 8.25 is never written as 8,25.
				string strFont = fc.ConvertToString(null, System.Globalization.CultureInfo.InvariantCulture, dp.Font);
				string strPoint = pc.ConvertToString(null, System.Globalization.CultureInfo.InvariantCulture, dp.Location);
		
				
				// Produces "Title=...,Font=...,Location=..." with the parts in that order.
				// ObjFromString reads this string back.
				return "Title=" + dp.Title + ",Font=" + strFont + ",Location=" + strPoint;
				
			}

			/// <summary>
			/// This overridden method creates an object from a string representation.
			/// </summary>
			protected override object ObjFromString(string str)
			{
				// This is the exact opposite of the above function.
				// This function takes as input a string produced by StringFromObj
				// and produces an object of this class.
				DialogProperty dp = new DialogProperty();

				// The string is split at the commas that start a name (Title=, Font=, Location=),
				// not at the commas the font and location texts hold. Pieces that do not split at '='
				// into exactly one name and one value are skipped, and unknown names are ignored.
				// Any property not read keeps its default: a null title and font, and location 0,0.
				string[] properties = System.Text.RegularExpressions.Regex.Split(str, ",(?=Title=|Font=|Location=)");
				if( properties != null )
				{
					foreach(string property in properties)
					{
						string[] nameValuePair = property.Split('=');
						if( nameValuePair != null && nameValuePair.Length == 2 )
						{
							// Names are matched case-sensitively and untrimmed, so " Title" does
							// not match.
							switch( nameValuePair[0] )
							{
								case "Title":
									// The title is trimmed when read back, although StringFromObj
									// writes it untrimmed.
									dp.strTitle = nameValuePair[1].Trim();
									break;
								case "Font": 
									System.Drawing.FontConverter fc = (System.Drawing.FontConverter)TypeDescriptor.GetConverter(typeof(System.Drawing.Font));
									dp.uiFont = (System.Drawing.Font)fc.ConvertFromString(null, System.Globalization.CultureInfo.InvariantCulture, nameValuePair[1]);
									break;
								case "Location":
									System.Drawing.PointConverter pc = (System.Drawing.PointConverter)TypeDescriptor.GetConverter(typeof(System.Drawing.Point));
									dp.ptLocation = (System.Drawing.Point)pc.ConvertFromString(null, System.Globalization.CultureInfo.InvariantCulture, nameValuePair[1]);
									break;
							}
						}
					}
				}
				return dp;
			}
		}
	}
}
