// Stand-in for the VB6 ADO data control (Microsoft.VisualBasic.Compatibility.VB6.ADODC), which cannot
// be had here: only the members the project calls. Refresh runs RecordSource through the ADODB
// stand-in's Recordset against the database that ConnectionString names.
using System.Windows.Forms;

namespace Microsoft.VisualBasic.Compatibility.VB6
{
    public class ADODC : Control
    {
        public enum BOFActionEnum { adDoMoveFirst }
        public enum EOFActionEnum { adDoMoveLast }
        public enum OrientationEnum { adHorizontal }

        public string RecordSource { get; set; }
        public string ConnectionString { get; set; }
        public ADODB.Recordset Recordset { get; private set; }
        public BOFActionEnum BOFAction { get; set; }
        public EOFActionEnum EOFAction { get; set; }
        public OrientationEnum Orientation { get; set; }
        public int CommandTimeout { get; set; }
        public ADODB.CommandTypeEnum CommandType { get; set; }
        public ADODB.CursorLocationEnum CursorLocation { get; set; }
        public ADODB.CursorTypeEnum CursorType { get; set; }
        public ADODB.LockTypeEnum LockType { get; set; }
        public ADODB.ConnectModeEnum Mode { get; set; }

        /// <summary>Runs RecordSource again and replaces Recordset with its rows.</summary>
        public override void Refresh()
        {
            var rs = new ADODB.Recordset();
            rs.Open(RecordSource, ConnectionString);
            Recordset = rs;
            base.Refresh();
        }
    }
}
