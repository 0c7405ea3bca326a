// Stand-in for the AutoCAD / Civil 3D API (Autodesk.AutoCAD.DatabaseServices core): written from what the project calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.Runtime;
using Newtonsoft.Json;
using AcException = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum OpenMode { ForRead = 0, ForWrite = 1, ForNotify = 2 }

    public partial struct Handle
    {
        public Handle(long value) { Value = value; }
        public long Value { get; }
        public override string ToString() => Value.ToString("X", CultureInfo.InvariantCulture);
        public static bool operator ==(Handle a, Handle b) => a.Value == b.Value;
        public static bool operator !=(Handle a, Handle b) => a.Value != b.Value;
        public override bool Equals(object obj) => obj is Handle h && h.Value == Value;
        public override int GetHashCode() => Value.GetHashCode();
    }

    /// <summary>Names an object of a database: the database and the object's handle.</summary>
    public partial struct ObjectId : IComparable<ObjectId>
    {
        private readonly Database _db;
        private readonly long _handle;

        internal ObjectId(Database db, long handle) { _db = db; _handle = handle; }

        public static ObjectId Null => default(ObjectId);
        public Database Database => _db;
        public Handle Handle => new Handle(_handle);
        public bool IsNull => _db == null || _handle == 0;
        public bool IsValid => !IsNull && _db.Find(_handle) != null;
        public bool IsErased => IsValid && _db.Find(_handle).IsErased;
        public bool IsEffectivelyErased => IsErased;
        public bool IsResident => IsValid;
        public long OldId => _handle;
        public IntPtr OldIdPtr => new IntPtr(_handle);
        public RXClass ObjectClass => IsValid ? RXObject.GetClass(_db.Find(_handle).GetType()) : null;

        /// <summary>Opens the object (the stand-in keeps objects live, so no top transaction is needed).</summary>
        public DBObject GetObject(OpenMode mode) => GetObject(mode, false);
        public DBObject GetObject(OpenMode mode, bool openErased) => GetObject(mode, openErased, false);
        public DBObject GetObject(OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
        {
            if (IsNull) throw new AcException(ErrorStatus.NullObjectId);
            var obj = _db.Find(_handle) ?? throw new AcException(ErrorStatus.InvalidInput, "No object with handle " + Handle);
            if (obj.IsErased && !openErased) throw new AcException(ErrorStatus.WasErased);
            // An entity on a locked layer can't be opened for write unless the open forces it.
            if (mode == OpenMode.ForWrite && !forceOpenOnLockedLayer && obj is Entity e && !e.LayerId.IsNull
                && ((LayerTableRecord)e.LayerId.GetObject(OpenMode.ForRead)).IsLocked)
                throw new AcException(ErrorStatus.OnLockedLayer);
            return obj;
        }

        public static bool operator ==(ObjectId a, ObjectId b) => a.Equals(b);
        public static bool operator !=(ObjectId a, ObjectId b) => !a.Equals(b);
        public static bool operator <(ObjectId a, ObjectId b) => a._handle < b._handle;
        public static bool operator >(ObjectId a, ObjectId b) => a._handle > b._handle;
        public bool Equals(ObjectId other) => (IsNull && other.IsNull) || (ReferenceEquals(_db, other._db) && _handle == other._handle);
        public override bool Equals(object obj) => obj is ObjectId id && Equals(id);
        public override int GetHashCode() => IsNull ? 0 : _handle.GetHashCode();
        public int CompareTo(ObjectId other) => _handle.CompareTo(other._handle);
        public override string ToString() => "(" + _handle.ToString(CultureInfo.InvariantCulture) + ")";
    }

    public partial class ObjectIdCollection : IEnumerable<ObjectId>, IDisposable
    {
        private readonly List<ObjectId> _ids = new List<ObjectId>();
        public ObjectIdCollection() { }
        public ObjectIdCollection(ObjectId[] ids) { _ids.AddRange(ids); }
        internal ObjectIdCollection(IEnumerable<ObjectId> ids) { _ids.AddRange(ids); }
        public int Count => _ids.Count;
        public ObjectId this[int index] { get => _ids[index]; set => _ids[index] = value; }
        public int Add(ObjectId id) { _ids.Add(id); return _ids.Count - 1; }
        public void Remove(ObjectId id) => _ids.Remove(id);
        public void RemoveAt(int index) => _ids.RemoveAt(index);
        public bool Contains(ObjectId id) => _ids.Contains(id);
        public int IndexOf(ObjectId id) => _ids.IndexOf(id);
        public void Clear() => _ids.Clear();
        public void CopyTo(ObjectId[] array, int index) => _ids.CopyTo(array, index);
        public IEnumerator<ObjectId> GetEnumerator() => _ids.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _ids.GetEnumerator();
        public void Dispose() { }
    }

    /// <summary>An object of a database. The stand-in keeps every object live: opening gives the object itself.</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public abstract partial class DBObject : RXObject
    {
        internal Database _db;
        internal long _handle;
        internal ObjectId _owner;
        private ResultBuffer _xdata;

        public ObjectId ObjectId => _db == null ? ObjectId.Null : new ObjectId(_db, _handle);
        public ObjectId Id => ObjectId;
        public Handle Handle => new Handle(_handle);
        public ObjectId OwnerId => _owner;
        public Database Database => _db;
        public bool IsErased { get; private set; }
        public bool IsNewObject => _db == null;
        /// <summary>
        /// Always true here, because the stub keeps no open state. AutoCAD reports whether the
        /// object is open for write or only for read.
        /// </summary>
        public bool IsWriteEnabled => true;
        public bool IsReadEnabled => true;
        public bool IsEraseStatusToggled => false;

        [JsonProperty("handle", Order = -10)]
        internal string HandleText
        {
            get => _handle == 0 ? null : _handle.ToString("X", CultureInfo.InvariantCulture);
            set => _handle = string.IsNullOrEmpty(value) ? 0 : long.Parse(value, NumberStyles.HexNumber, CultureInfo.InvariantCulture);
        }

        /// <summary>Called once the object is in the database after reading a drawing: owners add what they hold nested.</summary>
        internal virtual void Loaded() { }

        /// <summary>
        /// Both are no-ops here, whereas in AutoCAD they switch an open object between read and
        /// write.
        /// </summary>
        public void UpgradeOpen() { }
        public void DowngradeOpen() { }
        public void Erase() => Erase(true);
        public void Erase(bool erasing) { IsErased = erasing; }

        /// <summary>Extended data. Setting it replaces the data of the applications it names and keeps the others.</summary>
        [JsonProperty(Order = 100)]
        public ResultBuffer XData
        {
            get => _xdata == null || _xdata.Count == 0 ? null : new ResultBuffer(_xdata.AsArray());
            // The application names in the new data are not checked against the RegApp table,
            // whereas AutoCAD throws when one is not registered.
            set
            {
                if (value == null) return;
                var groups = Split(_xdata);
                foreach (var g in Split(value))
                    groups[g.Key] = g.Value;
                var all = new ResultBuffer();
                foreach (var g in groups.Values)
                    if (g.Count > 1) foreach (var tv in g) all.Add(tv);
                _xdata = all;
            }
        }

        public ResultBuffer GetXDataForApplication(string applicationName)
        {
            var groups = Split(_xdata);
            var key = groups.Keys.FirstOrDefault(k => string.Equals(k, applicationName, StringComparison.OrdinalIgnoreCase));
            return key == null ? null : new ResultBuffer(groups[key].ToArray());
        }

        private static Dictionary<string, List<TypedValue>> Split(ResultBuffer rb)
        {
            var groups = new Dictionary<string, List<TypedValue>>(StringComparer.OrdinalIgnoreCase);
            if (rb == null) return groups;
            List<TypedValue> current = null;
            foreach (var tv in rb)
            {
                if (tv.TypeCode == (short)DxfCode.ExtendedDataRegAppName)
                    groups[Convert.ToString(tv.Value, CultureInfo.InvariantCulture)] = current = new List<TypedValue>();
                if (current != null) current.Add(tv);
            }
            return groups;
        }
    }

    public partial struct Extents3d
    {
        public Extents3d(Geometry.Point3d min, Geometry.Point3d max) { MinPoint = min; MaxPoint = max; }
        public Geometry.Point3d MinPoint { get; private set; }
        public Geometry.Point3d MaxPoint { get; private set; }
        public void AddPoint(Geometry.Point3d p)
        {
            MinPoint = new Geometry.Point3d(Math.Min(MinPoint.X, p.X), Math.Min(MinPoint.Y, p.Y), Math.Min(MinPoint.Z, p.Z));
            MaxPoint = new Geometry.Point3d(Math.Max(MaxPoint.X, p.X), Math.Max(MaxPoint.Y, p.Y), Math.Max(MaxPoint.Z, p.Z));
        }
        public void AddExtents(Extents3d e) { AddPoint(e.MinPoint); AddPoint(e.MaxPoint); }
        public override string ToString() => "(" + MinPoint + "," + MaxPoint + ")";
    }

    /// <summary>The drawing: its objects by handle, its symbol tables and the current space.</summary>
    [JsonObject(MemberSerialization.OptIn)]
    public sealed partial class Database : IDisposable
    {
        /// <summary>Handles below this are kept for the objects that every drawing has.</summary>
        internal const long FirstFreeHandle = 0x20;
        private readonly List<DBObject> _objects = new List<DBObject>();
        private readonly Dictionary<long, DBObject> _byHandle = new Dictionary<long, DBObject>();
        private long _nextHandle = FirstFreeHandle;
        private long _nextDefaultHandle = 1;

        public Database() : this(true, true) { }

        /// <summary>
        /// Both arguments are ignored here, and only block, layer, text style and regapp tables are
        /// built. With buildDefaultDrawing false, AutoCAD gives an empty database to read a file
        /// into, and its default drawing holds more tables.
        /// </summary>
        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            TransactionManager = new TransactionManager(this);
            var bt = new BlockTable();
            BlockTableId = AddDefault(bt, ObjectId.Null);
            var ms = new BlockTableRecord { Name = BlockTableRecord.ModelSpace };
            AddDefault(ms, BlockTableId); bt.AddRecordId(ms.ObjectId);
            var ps = new BlockTableRecord { Name = BlockTableRecord.PaperSpace };
            AddDefault(ps, BlockTableId); bt.AddRecordId(ps.ObjectId);
            var lt = new LayerTable();
            LayerTableId = AddDefault(lt, ObjectId.Null);
            var layer0 = new LayerTableRecord { Name = "0", Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7) };
            AddDefault(layer0, LayerTableId); lt.AddRecordId(layer0.ObjectId);
            Clayer = layer0.ObjectId;
            var tst = new TextStyleTable();
            TextStyleTableId = AddDefault(tst, ObjectId.Null);
            var standard = new TextStyleTableRecord { Name = "Standard" };
            AddDefault(standard, TextStyleTableId); tst.AddRecordId(standard.ObjectId);
            Textstyle = standard.ObjectId;
            var rat = new RegAppTable();
            RegAppTableId = AddDefault(rat, ObjectId.Null);
            var acad = new RegAppTableRecord { Name = "ACAD" };
            AddDefault(acad, RegAppTableId); rat.AddRecordId(acad.ObjectId);
        }

        public TransactionManager TransactionManager { get; }
        public ObjectId BlockTableId { get; }
        public ObjectId LayerTableId { get; }
        public ObjectId TextStyleTableId { get; }
        public ObjectId RegAppTableId { get; }
        public ObjectId Clayer { get; set; }
        public ObjectId Textstyle { get; set; }
        /// <summary>The drawing file it was read from or saved to.</summary>
        public string Filename { get; set; } = "";
        public string OriginalFileName => Filename;
        /// <summary>True while model space is current; false when a layout (paper space) is.</summary>
        [JsonProperty]
        public bool TileMode { get; set; } = true;

        public ObjectId CurrentSpaceId => BlockTable.GetRecordId(this, TileMode ? BlockTableRecord.ModelSpace : BlockTableRecord.PaperSpace);
        public ObjectId ModelSpaceId => BlockTable.GetRecordId(this, BlockTableRecord.ModelSpace);
        public ObjectId PaperSpaceId => BlockTable.GetRecordId(this, BlockTableRecord.PaperSpace);

        /// <summary>Every object of the drawing, erased ones included, in the order they were added.</summary>
        public IEnumerable<DBObject> Objects => _objects;

        /// <summary>The ids of the drawing's live objects of type T (those the test holds for), in drawing order.</summary>
        internal ObjectIdCollection IdsOf<T>(Func<T, bool> which = null) where T : DBObject =>
            new ObjectIdCollection(_objects.OfType<T>().Where(o => !o.IsErased && (which == null || which(o))).Select(o => o.ObjectId));

        internal DBObject Find(long handle) => _byHandle.TryGetValue(handle, out var o) ? o : null;

        /// <summary>
        /// createIfNotFound and reserved are ignored, and an unknown handle gives a null id. In
        /// AutoCAD, createIfNotFound true makes an id for an unknown handle.
        /// </summary>
        public ObjectId GetObjectId(bool createIfNotFound, Handle objHandle, int reserved)
        {
            var o = Find(objHandle.Value);
            return o != null ? o.ObjectId : ObjectId.Null;
        }

        public bool TryGetObjectId(Handle objHandle, out ObjectId id)
        {
            id = GetObjectId(false, objHandle, 0);
            return !id.IsNull;
        }

        private ObjectId AddDefault(DBObject obj, ObjectId owner) => Add(obj, owner, _nextDefaultHandle++);

        /// <summary>Makes the object database-resident under the owner given; a handle of 0 takes the next free one.</summary>
        internal ObjectId Add(DBObject obj, ObjectId owner, long handle = 0)
        {
            if (obj._db != null) throw new AcException(ErrorStatus.InvalidInput, "The object is already in a database");
            if (handle == 0) handle = obj._handle != 0 && Find(obj._handle) == null ? obj._handle : _nextHandle;
            if (Find(handle) != null) throw new AcException(ErrorStatus.DuplicateKey, "Handle " + handle.ToString("X") + " is used twice");
            obj._db = this;
            obj._handle = handle;
            obj._owner = owner;
            _objects.Add(obj);
            _byHandle[handle] = obj;
            if (handle >= _nextHandle) _nextHandle = handle + 1;
            return obj.ObjectId;
        }

        /// <summary>Takes an object out of the drawing again (an aborted transaction's new objects).</summary>
        internal void Remove(DBObject obj)
        {
            if (obj._db != this) return;
            var owner = Find(obj._owner.OldId);
            (owner as BlockTableRecord)?.RemoveEntityId(obj.ObjectId);
            (owner as SymbolTable)?.RemoveRecordId(obj.ObjectId);
            _objects.Remove(obj);
            _byHandle.Remove(obj._handle);
            obj._db = null;
        }

        /// <summary>
        /// Does nothing here, whereas disposing an AutoCAD database frees it.
        /// </summary>
        public void Dispose() { }
    }

    /// <summary>Keeps the stack of open transactions of a database.</summary>
    public partial class TransactionManager
    {
        private readonly Stack<Transaction> _stack = new Stack<Transaction>();
        internal TransactionManager(Database db) { Database = db; }
        internal Database Database { get; }

        public Transaction StartTransaction() => Push(new Transaction(this));
        public OpenCloseTransaction StartOpenCloseTransaction() => (OpenCloseTransaction)Push(new OpenCloseTransaction(this));
        public int NumberOfActiveTransactions => _stack.Count;

        /// <summary>A view of the innermost transaction; disposing the view leaves the transaction open.</summary>
        public Transaction TopTransaction => _stack.Count == 0 ? null : new Transaction(_stack.Peek());

        /// <summary>
        /// No transaction needs to be open here, whereas AutoCAD's TransactionManager.GetObject
        /// throws when none is active.
        /// </summary>
        public DBObject GetObject(ObjectId id, OpenMode mode) => id.GetObject(mode);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => id.GetObject(mode, openErased);
        public void AddNewlyCreatedDBObject(DBObject obj, bool add) => _stack.Peek().AddNewlyCreatedDBObject(obj, add);

        private Transaction Push(Transaction t) { _stack.Push(t); return t; }
        internal void Pop(Transaction t)
        {
            if (_stack.Count > 0 && _stack.Peek() == t) _stack.Pop();
        }
    }

    /// <summary>A transaction. Commit keeps what was added; disposing it uncommitted takes its new objects out again.</summary>
    public partial class Transaction : RXObject
    {
        private readonly TransactionManager _manager;
        private readonly Transaction _view;
        private readonly List<DBObject> _created = new List<DBObject>();
        private bool _ended;

        internal Transaction(TransactionManager manager) { _manager = manager; }
        internal Transaction(Transaction viewOf) { _view = viewOf; _manager = viewOf._manager; }

        public TransactionManager TransactionManager => _manager;

        public DBObject GetObject(ObjectId id, OpenMode mode) => id.GetObject(mode);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => id.GetObject(mode, openErased);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer) => id.GetObject(mode, openErased, forceOpenOnLockedLayer);

        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
            if (_view != null) { _view.AddNewlyCreatedDBObject(obj, add); return; }
            if (add) _created.Add(obj); else _created.Remove(obj);
        }

        public void Commit()
        {
            if (_view != null) { _view.Commit(); return; }
            _ended = true;
            _manager.Pop(this);
        }

        /// <summary>
        /// Aborting only takes the transaction's new objects out again, and changes made to
        /// existing objects stay. An AutoCAD abort rolls those changes back too.
        /// </summary>
        public void Abort()
        {
            if (_view != null) { _view.Abort(); return; }
            if (_ended) return;
            _ended = true;
            foreach (var o in _created) o.Database?.Remove(o);
            _manager.Pop(this);
        }

        public override void Dispose()
        {
            if (_view == null && !_ended) Abort();
            base.Dispose();
        }
    }

    public partial class OpenCloseTransaction : Transaction
    {
        internal OpenCloseTransaction(TransactionManager manager) : base(manager) { }
    }

    public static partial class HostApplicationServices
    {
        private static Database _working;
        /// <summary>The active document's database, unless one was set.</summary>
        public static Database WorkingDatabase
        {
            get => _working ?? ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Database;
            set => _working = value;
        }
    }
}
