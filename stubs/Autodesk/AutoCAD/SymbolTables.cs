// Stand-in for the AutoCAD / Civil 3D API (symbol tables of Autodesk.AutoCAD.DatabaseServices): written from what the project calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Runtime;
using Newtonsoft.Json;
using AcException = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>A table of named records (blocks, layers, text styles, applications): enumerates the ids of its records.</summary>
    public abstract partial class SymbolTable : DBObject, IEnumerable<ObjectId>
    {
        private readonly List<ObjectId> _records = new List<ObjectId>();

        internal void AddRecordId(ObjectId id) => _records.Add(id);
        internal void RemoveRecordId(ObjectId id) => _records.Remove(id);
        internal IEnumerable<SymbolTableRecord> Records => _records.Select(id => (SymbolTableRecord)id.GetObject(OpenMode.ForRead, true)).Where(r => !r.IsErased);

        public bool Has(string key) => Find(key) != null;
        public bool Has(ObjectId id) => _records.Contains(id) && !id.IsErased;

        public ObjectId this[string key] => Find(key)?.ObjectId ?? throw new AcException(ErrorStatus.KeyNotFound, key);

        /// <summary>Adds a record to the table and to the database; the name must be valid and not taken.</summary>
        public ObjectId Add(SymbolTableRecord record)
        {
            if (_db == null) throw new AcException(ErrorStatus.NotApplicable, "The table is not in a database");
            SymbolUtilityServices.ValidateSymbolName(record.Name, false);
            if (Has(record.Name)) throw new AcException(ErrorStatus.DuplicateKey, record.Name);
            var id = _db.Add(record, ObjectId);
            _records.Add(id);
            return id;
        }

        internal SymbolTableRecord Find(string key) =>
            Records.FirstOrDefault(r => string.Equals(r.Name, key, StringComparison.OrdinalIgnoreCase));

        public IEnumerator<ObjectId> GetEnumerator() => _records.Where(id => !id.IsErased).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public abstract partial class SymbolTableRecord : DBObject
    {
        [JsonProperty(Order = -5)]
        public string Name { get; set; } = "";
    }

    public static partial class SymbolUtilityServices
    {
        private static readonly char[] Invalid = "<>/\\\":;?*|,=`".ToCharArray();

        public static bool IsValidSymbolName(string name, bool allowVerticalBar) => !string.IsNullOrWhiteSpace(name)
            && name.Length <= 255 && name.IndexOfAny(allowVerticalBar ? Invalid.Where(c => c != '|').ToArray() : Invalid) < 0;

        /// <summary>Throws eInvalidInput for an empty name, one too long or one with a character that names can't hold.</summary>
        public static void ValidateSymbolName(string name, bool allowVerticalBar)
        {
            if (!IsValidSymbolName(name, allowVerticalBar)) throw new AcException(ErrorStatus.InvalidInput, "Invalid symbol name: " + name);
        }
    }

    public partial class BlockTable : SymbolTable
    {
        internal static ObjectId GetRecordId(Database db, string name) =>
            ((BlockTable)db.BlockTableId.GetObject(OpenMode.ForRead)).Find(name)?.ObjectId ?? ObjectId.Null;
    }

    /// <summary>A block definition, model space or a paper space: enumerates the ids of its entities.</summary>
    public partial class BlockTableRecord : SymbolTableRecord, IEnumerable<ObjectId>
    {
        public const string ModelSpace = "*Model_Space";
        public const string PaperSpace = "*Paper_Space";
        private readonly List<ObjectId> _entities = new List<ObjectId>();

        [JsonProperty]
        public Geometry.Point3d Origin { get; set; }
        [JsonProperty]
        public string Comments { get; set; } = "";
        public bool IsLayout => Name.StartsWith("*Model_Space", StringComparison.OrdinalIgnoreCase) || Name.StartsWith("*Paper_Space", StringComparison.OrdinalIgnoreCase);
        public bool IsAnonymous => Name.StartsWith("*") && !IsLayout;
        /// <summary>
        /// Always false in this stub, which loads no external references, unlike AutoCAD, where it
        /// is true for a block that an attached external reference drawing defines.
        /// </summary>
        public bool IsFromExternalReference => false;

        /// <summary>Puts the entity into the database, owned by this block.</summary>
        public ObjectId AppendEntity(Entity entity)
        {
            if (_db == null) throw new AcException(ErrorStatus.NotApplicable, "The block is not in a database");
            var id = _db.Add(entity, ObjectId);
            _entities.Add(id);
            return id;
        }

        private List<Entity> _pending;

        /// <summary>The block's entities as the drawing file nests them (model space's stand at the top of the file).</summary>
        [JsonProperty("Entities")]
        internal List<Entity> EntitiesInFile
        {
            get => Name == ModelSpace ? null : Entities.ToList();
            set => _pending = value;
        }

        internal override void Loaded()
        {
            foreach (var e in _pending ?? new List<Entity>()) { AppendEntity(e); e.Loaded(); }
            _pending = null;
        }

        internal void RemoveEntityId(ObjectId id) => _entities.Remove(id);
        internal IEnumerable<Entity> Entities => _entities.Where(id => !id.IsErased).Select(id => (Entity)id.GetObject(OpenMode.ForRead));

        public IEnumerator<ObjectId> GetEnumerator() => _entities.Where(id => !id.IsErased).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class LayerTable : SymbolTable { }

    public partial class LayerTableRecord : SymbolTableRecord
    {
        [JsonProperty]
        public Colors.Color Color { get; set; } = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7);
        [JsonProperty]
        public bool IsOff { get; set; }
        [JsonProperty]
        public bool IsFrozen { get; set; }
        [JsonProperty]
        public bool IsLocked { get; set; }
        [JsonProperty]
        public bool IsPlottable { get; set; } = true;
        [JsonProperty]
        public string Description { get; set; } = "";
    }

    public partial class TextStyleTable : SymbolTable { }

    public partial class TextStyleTableRecord : SymbolTableRecord
    {
        [JsonProperty]
        public string FileName { get; set; } = "txt";
        [JsonProperty]
        public double TextSize { get; set; }
    }

    public partial class RegAppTable : SymbolTable { }

    public partial class RegAppTableRecord : SymbolTableRecord { }
}
