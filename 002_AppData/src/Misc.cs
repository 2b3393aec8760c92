/*
 * Supplies a forward-only IDataReader over the rows of one DataTable, and generates and parses
 * identifier-style names. The reader walks rows in table order, exposes a single result set, and
 * converts values to the requested type with System.Convert and the current culture. NameGenerator
 * turns text into an identifier, then appends numbers until the name clashes with no given name
 * and every NameConflict handler accepts it. Static helpers read a plain or bracketed name from
 * text and skip whitespace.
 */
namespace App.Data {
    /// <summary>
    /// Reader positioned before the first row until Read succeeds.
    /// </summary>
    public class UnboundDataReader : System.MarshalByRefObject, System.Data.IDataReader{
        private System.Data.DataTable dataTable;
        private int rowIndex = -1;
        private System.Data.DataRow currentRow;
        public UnboundDataReader(System.Data.DataTable dataTable) {
            this.dataTable = dataTable;
        }
        /// <summary>
        /// Leaves the table null; it must be set through DataTable before reading.
        /// </summary>
        public UnboundDataReader() {
        }
        /// <summary>
        /// Releases nothing; Close is what disposes the table.
        /// </summary>
        public void Dispose() {
        }
        public bool NextResult() {
            return false;
        }
        public System.Data.DataTable GetSchemaTable() {
            throw new System.NotSupportedException();
        }
        /// <summary>
        /// Disposes the table and drops it, after which IsClosed is true.
        /// </summary>
        public void Close() {
            dataTable.Dispose();
            dataTable = null;
        }
        /// <summary>
        /// The first test keeps the position from moving past the end. With two rows, Read returns
        /// true at 0 and 1, false when moving to 2, and false again without moving.
        /// </summary>
        public bool Read() {
            if (rowIndex >= dataTable.Rows.Count)
                return false;
            if (++rowIndex >= dataTable.Rows.Count)
                return false;
            currentRow = dataTable.Rows[rowIndex];
            return true;
        }
        public int Depth {
            get { return 0; }
        }
        public bool IsClosed {
            get { return dataTable == null; }
        }
        public int RecordsAffected {
            get { return -1; }
        }
        public int FieldCount {
            get { return dataTable.Columns.Count; }
        }
        /// <summary>
        /// Both indexers read the row loaded by the last successful Read.
        /// </summary>
        public object this[string name] {
            get {
                return currentRow[name];
            }
        }
        public object this[int i] {
            get {
                return currentRow[i];
            }
        }
        /// <summary>
        /// Each typed getter converts the raw value with System.Convert under the current culture,
        /// so parsing of strings follows that culture.
        /// </summary>
        public bool GetBoolean(int i) {
            return System.Convert.ToBoolean(this[i], System.Globalization.CultureInfo.CurrentCulture);
        }
        public byte GetByte(int i) {
            return System.Convert.ToByte(this[i], System.Globalization.CultureInfo.CurrentCulture);
        }
        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length) {
            throw new System.NotSupportedException();
        }
        public char GetChar(int i) {
            return System.Convert.ToChar(this[i], System.Globalization.CultureInfo.CurrentCulture);
        }
        public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length) {
            throw new System.NotSupportedException();
        }
        public System.Data.IDataReader GetData(int i) {
            throw new System.NotSupportedException();
        }
        public string GetDataTypeName(int i) {
            return dataTable.Columns[i].DataType.FullName;
        }
        public System.DateTime GetDateTime(int i) {
            return System.Convert.ToDateTime(this[i], System.Globalization.CultureInfo.CurrentCulture);
        }
        public decimal GetDecimal(int i) {
            return System.Convert.ToDecimal(this[i], System.Globalization.CultureInfo.CurrentCulture);
        }
        public double GetDouble(int i) {
            return System.Convert.ToDouble(this[i], System.Globalization.CultureInfo.CurrentCulture);
        }
        public System.Type GetFieldType(int i) {
            return dataTable.Columns[i].DataType;
        }
        public float GetFloat(int i) {
            return System.Convert.ToSingle(this[i], System.Globalization.CultureInfo.CurrentCulture);
        }
        public System.Guid GetGuid(int i) {
            // The value is turned into text and parsed as a Guid.
            return new System.Guid(System.Convert.ToString(this[i], System.Globalization.CultureInfo.CurrentCulture));
        }
        public short GetInt16(int i) {
            return System.Convert.ToInt16(this[i], System.Globalization.CultureInfo.CurrentCulture);
        }
        public int GetInt32(int i) {
            return System.Convert.ToInt32(this[i], System.Globalization.CultureInfo.CurrentCulture);
        }
        public long GetInt64(int i) {
            return System.Convert.ToInt64(this[i], System.Globalization.CultureInfo.CurrentCulture);
        }
        public string GetName(int i) {
            return dataTable.Columns[i].ColumnName;
        }
        public int GetOrdinal(string name) {
            return dataTable.Columns[name].Ordinal;
        }
        public string GetString(int i) {
            return System.Convert.ToString(this[i], System.Globalization.CultureInfo.CurrentCulture);
        }
        public object GetValue(int i) {
            return this[i];
        }
        /// <summary>
        /// Fills as many entries as values has and returns that count.
        /// </summary>
        public int GetValues(object[] values) {
            for (int i = 0; i < values.Length; i++)
                values[i] = this[i];
            return values.Length;
        }
        public bool IsDBNull(int i) {
            return currentRow.IsNull(i);
        }
        public System.Data.DataTable DataTable {
            get { return dataTable; }
            set { dataTable = value; }
        }
    }
    /// <summary>
    /// Lets a NameConflict handler reject a proposed name and, on a first attempt, offer a
    /// replacement through Name.
    /// </summary>
    internal class NameConflictEventArgs : System.EventArgs {
        private string name = "";
        private object userData;
        private bool firstAttempt;
        /// <summary>
        /// A name counts as accepted unless a handler sets this to false.
        /// </summary>
        private bool accepted = true;
        internal NameConflictEventArgs(string name, object userData, bool firstAttempt) {
            this.name = name;
            this.userData = userData;
            this.firstAttempt = firstAttempt;
        }
        internal bool Accepted {
            get { return accepted; }
            set { accepted = value; }
        }
        internal string Name {
            get { return name; }
            set { name = value; }
        }
        internal object UserData {
            get { return userData; }
        }
        internal bool FirstAttempt {
            get { return firstAttempt; }
        }
    }
}
namespace App.Data {
    internal delegate void NameConflictHandler(object sender, NameConflictEventArgs e);
    /// <summary>
    /// Builds unique identifier-style names, asking NameConflict handlers to confirm each
    /// candidate.
    /// </summary>
    internal class NameGenerator {
        private NameConflictHandler nameConflict;
        private object currentUserData;
        /// <summary>
        /// The accessors are synchronized, so adding and removing handlers do not interleave.
        /// </summary>
        internal event NameConflictHandler NameConflict {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add { nameConflict += value; }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove { nameConflict -= value; }
        }
        /// <summary>
        /// Makes name usable as an identifier when asked, then searches for the first candidate
        /// that neither matches an existing name (ignoring case) nor is rejected by a handler.
        /// userData is passed to each handler.
        /// </summary>
        internal string GenerateName(string name, bool replaceInvalidChars, System.Collections.ArrayList existingNames, object userData) {
            currentUserData = userData;
            string baseName = null;
            if (replaceInvalidChars) {
                for (int i = 0; i < name.Length; i++) {
                    char ch = name[i];
                    // Each invalid character becomes '_', including a first character that is a
                    // digit. For example, "1 ab" becomes "__ab".
                    if (i == 0 && !IsIdentifierStart(ch) || !IsIdentifierPart(ch)) {
                        if (baseName == null)
                            baseName = i == 0 ? "" : name.Substring(0, i);
                        baseName += "_";
                        continue;
                    }
                    if (baseName != null)
                        baseName += ch;
                }
            }
            // Text with no invalid characters is kept as given; an empty result becomes "Unnamed".
            if (baseName == null)
                baseName = name;
            if (baseName.Length == 0)
                baseName = "Unnamed";
            name = baseName;
            bool conflict = true;
            int counter = 0;
            // With existing names "Order" and "Order1", "order" clashes, then "order1" clashes,
            // and "order2" is returned.
            while (conflict) {
                conflict = false;
                bool renamed = false;
                if (existingNames != null) {
                    foreach (string existingName in existingNames) {
                        if (System.String.Compare(existingName, name, true, System.Globalization.CultureInfo.InvariantCulture) == 0)
                            conflict = true;
                    }
                }
                // Handlers are asked only about names that passed the list check. FirstAttempt is
                // true while no number has been appended.
                if (!conflict && nameConflict != null) {
                    NameConflictEventArgs args = new NameConflictEventArgs(name, currentUserData, counter == 0);
                    nameConflict(this, args);
                    conflict = !args.Accepted;
                    if (conflict && counter == 0) {
                        renamed = !(System.String.Compare(name, args.Name, true, System.Globalization.CultureInfo.InvariantCulture) == 0);
                        name = args.Name;
                    }
                }
                // A rejection without a changed name appends the next number to the base name. A
                // handler's new name on a first attempt is checked as it is, and since the counter
                // stays 0 it is still reported as a first attempt.
                if (conflict && !renamed)
                    name = baseName + (++counter).ToString(System.Globalization.CultureInfo.InvariantCulture);
            }
            return name;
        }
        /// <summary>
        /// Reads a name starting at position and leaves position after it. "[a\]b]" gives "a]b" and
        /// stops after the closing bracket; "abc def" gives "abc" and stops at the space.
        /// </summary>
        internal static string ParseBracketedName(string text, ref int position) {
            string result = "";
            int start = position;
            bool bracketed = text[position] == '[';
            if (bracketed)
                position++;
            bool closed = false;
            while (!closed && position < text.Length) {
                char ch = text[position];
                bool skip = false;
                if (bracketed) {
                    // A backslash before ']' is dropped, and that ']' is kept as text instead of
                    // closing the name.
                    if (ch == '\\' && position < text.Length - 1 && text[position + 1] == ']') {
                        skip = true;
                    } else if (ch == ']' && position > start && text[position - 1] != '\\') {
                        closed = true;
                        skip = true;
                    }
                }
                if (!skip) {
                    // An unbracketed name ends at the first character that is not a letter, digit
                    // or '_'.
                    if (!bracketed && !IsIdentifierPart(ch))
                        break;
                    result += ch;
                }
                position++;
            }
            return result;
        }
        /// <summary>
        /// An index outside the text is returned unchanged; otherwise the position of the first
        /// non-whitespace character, or the text length.
        /// </summary>
        internal static int SkipWhitespace(string text, int index) {
            if (index < 0 || index >= text.Length)
                return index;
            int position = index;
            while (position < text.Length && char.IsWhiteSpace(text, position))
                position++;
            return position;
        }
        /// <summary>
        /// Letters and '_' may start a name; digits may also follow.
        /// </summary>
        internal static bool IsIdentifierStart(char c) {
            return char.IsLetter(c) || c == '_';
        }
        internal static bool IsIdentifierPart(char c) {
            return char.IsLetterOrDigit(c) || c == '_';
        }
    }
}
