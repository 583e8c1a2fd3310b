// Stand-in for ADODB (ActiveX Data Objects): a connection to the open database and recordsets.
// The stand-in database is a folder of object definitions and holds no tables, so every
// recordset it opens is empty (EOF at once).
using System;
using System.Collections;
using System.Collections.Generic;

namespace ADODB
{
    public enum CursorLocationEnum { adUseNone = 1, adUseServer = 2, adUseClient = 3 }
    public enum CursorTypeEnum { adOpenUnspecified = -1, adOpenForwardOnly = 0, adOpenKeyset = 1, adOpenDynamic = 2, adOpenStatic = 3 }
    public enum LockTypeEnum { adLockUnspecified = -1, adLockReadOnly = 1, adLockPessimistic = 2, adLockOptimistic = 3, adLockBatchOptimistic = 4 }

    public class Connection
    {
        public string ConnectionString { get; set; }
        /// <summary>0 closed, 1 open (adStateClosed / adStateOpen).</summary>
        public int State { get; private set; }

        public Connection() { ConnectionString = string.Empty; }

        public void Open(string ConnectionString = "", string UserID = "", string Password = "", int Options = -1)
        {
            if (!string.IsNullOrEmpty(ConnectionString)) this.ConnectionString = ConnectionString;
            if (string.IsNullOrEmpty(this.ConnectionString)) throw new InvalidOperationException("No connection string");
            State = 1;
        }

        public void Close()
        {
            if (State == 0) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
            State = 0;
        }
    }

    public class Field
    {
        public string Name { get; internal set; }
        public object Value { get; set; }
    }

    public class Fields : IEnumerable
    {
        internal readonly List<Field> Items = new List<Field>();
        public int Count { get { return Items.Count; } }
        public Field this[object Index]
        {
            get
            {
                string s = Index as string;
                Field f = s != null ? Items.Find(x => string.Equals(x.Name, s, StringComparison.OrdinalIgnoreCase))
                                    : Items[Convert.ToInt32(Index)];
                if (f == null) throw new IndexOutOfRangeException("Item cannot be found in the collection");
                return f;
            }
        }
        public IEnumerator GetEnumerator() { return Items.GetEnumerator(); }
    }

    public class Recordset
    {
        private readonly List<object[]> _rows = new List<object[]>();
        private int _position;

        public CursorLocationEnum CursorLocation { get; set; }
        public object ActiveConnection { get; set; }
        public Fields Fields { get; private set; }
        public bool EOF { get { return _position >= _rows.Count; } }
        public bool BOF { get { return _rows.Count == 0 || _position < 0; } }

        public Recordset()
        {
            CursorLocation = CursorLocationEnum.adUseServer;
            Fields = new Fields();
        }

        public void Open(object Source, object ActiveConnection, CursorTypeEnum CursorType = CursorTypeEnum.adOpenUnspecified, LockTypeEnum LockType = LockTypeEnum.adLockUnspecified, int Options = -1)
        {
            object connection = ActiveConnection is Connection ? ActiveConnection : this.ActiveConnection;
            Connection c = connection as Connection;
            if (c == null || c.State != 1) throw new InvalidOperationException("The connection cannot be used to perform this operation.");
            _rows.Clear();
            _position = 0;
        }

        public void MoveNext()
        {
            if (EOF) throw new InvalidOperationException("Either BOF or EOF is True.");
            _position++;
            SetFields();
        }

        public void Close() { _rows.Clear(); }

        private void SetFields()
        {
            if (EOF) return;
            for (int i = 0; i < Fields.Count; i++) Fields.Items[i].Value = _rows[_position][i];
        }
    }
}
