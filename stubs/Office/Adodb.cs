// Stand-in for ADODB (ActiveX Data Objects): a connection to the open database and recordsets.
// The stand-in database is a folder of object definitions and holds no tables, so every
// recordset it opens is empty (EOF at once) and has no fields.
using System;

namespace ADODB
{
    public enum CursorLocationEnum { adUseNone = 1, adUseServer = 2, adUseClient = 3 }
    public enum CursorTypeEnum { adOpenUnspecified = -1, adOpenForwardOnly = 0, adOpenKeyset = 1, adOpenDynamic = 2, adOpenStatic = 3 }
    public enum LockTypeEnum { adLockUnspecified = -1, adLockReadOnly = 1, adLockPessimistic = 2, adLockOptimistic = 3, adLockBatchOptimistic = 4 }

    public class Connection
    {
        public string ConnectionString { get; set; }
        internal bool IsOpen;

        public Connection() { ConnectionString = string.Empty; }

        public void Open(string ConnectionString = "")
        {
            if (!string.IsNullOrEmpty(ConnectionString)) this.ConnectionString = ConnectionString;
            if (string.IsNullOrEmpty(this.ConnectionString)) throw new InvalidOperationException("No connection string");
            IsOpen = true;
        }

        public void Close()
        {
            if (!IsOpen) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
            IsOpen = false;
        }
    }

    public class Field
    {
        public object Value { get; set; }
    }

    public class Fields
    {
        public Field this[object Index]
        {
            // Throws for every index, where ADODB returns the named or numbered field when the
            // recordset has it.
            get { throw new IndexOutOfRangeException("Item cannot be found in the collection"); }
        }
    }

    public class Recordset
    {
        public CursorLocationEnum CursorLocation { get; set; }
        public object ActiveConnection { get; set; }
        public Fields Fields { get; private set; }
        public bool EOF { get { return true; } }

        public Recordset()
        {
            CursorLocation = CursorLocationEnum.adUseServer;
            Fields = new Fields();
        }

        /// <summary>
        /// Ignores Source, CursorType and LockType and only checks that the connection is open;
        /// ADODB would run the source and fill the recordset.
        /// </summary>
        public void Open(object Source, object ActiveConnection, CursorTypeEnum CursorType = CursorTypeEnum.adOpenUnspecified, LockTypeEnum LockType = LockTypeEnum.adLockUnspecified)
        {
            Connection c = (ActiveConnection is Connection ? ActiveConnection : this.ActiveConnection) as Connection;
            if (c == null || !c.IsOpen) throw new InvalidOperationException("The connection cannot be used to perform this operation.");
        }

        public void MoveNext()
        {
            throw new InvalidOperationException("Either BOF or EOF is True.");
        }
    }
}
