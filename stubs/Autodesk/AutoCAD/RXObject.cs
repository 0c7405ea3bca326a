// Stand-in for the AutoCAD / Civil 3D API (Autodesk.AutoCAD.Runtime run-time classes): written from what the project calls.
using System;
using System.Collections.Concurrent;

namespace Autodesk.AutoCAD.Runtime
{
    /// <summary>Base of the host's objects; GetClass gives one RXClass per type, so classes compare with ==.</summary>
    public partial class RXObject : IDisposable
    {
        private static readonly ConcurrentDictionary<Type, RXClass> Classes = new ConcurrentDictionary<Type, RXClass>();
        public static RXClass GetClass(Type type) => Classes.GetOrAdd(type, t => new RXClass(t));
        public RXClass GetRXClass() => GetClass(GetType());
        public bool IsDisposed { get; private set; }
        public virtual void Dispose() { IsDisposed = true; }
    }

    public sealed partial class RXClass
    {
        internal RXClass(Type type) { Type = type; }
        internal Type Type { get; }
        public string Name => Type.Name;
        public string DxfName => Type.Name.ToUpperInvariant();
        public RXClass MyParent => Type.BaseType == null || Type.BaseType == typeof(object) ? null : RXObject.GetClass(Type.BaseType);
        public bool IsDerivedFrom(RXClass other) => other != null && other.Type.IsAssignableFrom(Type);
        public override string ToString() => Name;
    }
}
