// Stand-in for the AutoCAD / Civil 3D API (assemblies and subassemblies of Autodesk.Civil): written from what the project calls.
// Both are entities of model space. An assembly lists its subassemblies by handle in "Subassemblies"; a subassembly keeps
// its double input parameters in "ParamsDouble" (name, display order, value). A Subassembly Composer package (.pkt) is
// read in the stand-in's plain form: a text file with one double input parameter a line, "name display-order [value]",
// and '#' comment lines.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.Runtime;
using Newtonsoft.Json;

namespace Autodesk.Civil.ApplicationServices
{
    public sealed partial class CivilDocument
    {
        public AssemblyCollection AssemblyCollection => new AssemblyCollection(Database);
        public SubassemblyCollection SubassemblyCollection => new SubassemblyCollection(Database);
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public enum AssemblyType { Railway }

    /// <summary>The drawing's entities of type T, by id.</summary>
    public abstract partial class CivilEntityCollection<T> : IEnumerable<ObjectId> where T : Entity
    {
        protected readonly Database Database;
        internal CivilEntityCollection(Database database) { Database = database; }

        protected ObjectId Append(T entity)
        {
            var ms = (BlockTableRecord)Database.ModelSpaceId.GetObject(OpenMode.ForWrite);
            return ms.AppendEntity(entity);
        }

        public IEnumerator<ObjectId> GetEnumerator() =>
            Database.IdsOf<T>().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class AssemblyCollection : CivilEntityCollection<Assembly>
    {
        internal AssemblyCollection(Database database) : base(database) { }

        public ObjectId Add(string name, AssemblyType type, Point3d location) =>
            Append(new Assembly { Name = name, AssemblyType = type, Location = location });
    }

    public partial class SubassemblyCollection : CivilEntityCollection<Subassembly>
    {
        internal SubassemblyCollection(Database database) : base(database) { }

        /// <summary>Creates a subassembly named so from a package; a name already in the drawing or a file that is no package throws.</summary>
        public ObjectId ImportSACSubassembly(string subassemblyName, string pktFilePath, Point3d location)
        {
            if (this.Any(id => ((Subassembly)id.GetObject(OpenMode.ForRead)).Name == subassemblyName))
                throw new ArgumentException("A subassembly named " + subassemblyName + " is already in the drawing");
            if (!File.Exists(pktFilePath)) throw new ArgumentException("No package at " + pktFilePath);
            var sub = new Subassembly { Name = subassemblyName, Location = location };
            foreach (var line in File.ReadAllLines(pktFilePath).Select(l => l.Trim()).Where(l => l.Length > 0 && !l.StartsWith("#")))
            {
                var f = line.Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
                if (f.Length < 2 || !ushort.TryParse(f[1], NumberStyles.Integer, CultureInfo.InvariantCulture, out var order))
                    throw new ArgumentException("Not a package: " + pktFilePath);
                sub.Params.Add(new ParamDouble { Key = f[0], DisplayOrder = order,
                    Value = f.Length > 2 ? double.Parse(f[2], CultureInfo.InvariantCulture) : 0 });
            }
            return Append(sub);
        }
    }

    public partial class Assembly : Entity
    {
        [JsonProperty]
        public AssemblyType AssemblyType { get; internal set; }
        [JsonProperty]
        public Point3d Location { get; internal set; }
        [JsonProperty("Subassemblies")]
        internal List<ObjectId> SubassemblyIds { get; set; } = new List<ObjectId>();

        public void AddSubassembly(ObjectId subassemblyId)
        {
            if (!(subassemblyId.GetObject(OpenMode.ForRead) is Subassembly)) throw new ArgumentException("Not a subassembly");
            SubassemblyIds.Add(subassemblyId);
        }
    }

    public partial class Subassembly : Entity
    {
        [JsonProperty]
        public Point3d Location { get; internal set; }
        [JsonProperty("ParamsDouble")]
        internal List<ParamDouble> Params { get; set; } = new List<ParamDouble>();

        public ParamDoubleCollection ParamsDouble => new ParamDoubleCollection(Params);
    }
}

namespace Autodesk.Civil.Runtime
{
    /// <summary>A double input parameter of a subassembly.</summary>
    public partial class ParamDouble
    {
        [JsonProperty]
        public string Key { get; internal set; }
        [JsonProperty]
        public ushort DisplayOrder { get; internal set; }
        [JsonProperty]
        public double Value { get; set; }
    }

    public partial class ParamDoubleCollection : IEnumerable<ParamDouble>
    {
        private readonly List<ParamDouble> _items;
        internal ParamDoubleCollection(List<ParamDouble> items) { _items = items; }
        public int Count => _items.Count;
        public IEnumerator<ParamDouble> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
