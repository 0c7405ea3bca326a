using Autodesk.AutoCAD.DatabaseServices;
using System;

namespace AutoCAD.Extensions.DatabaseServices
{
    /// <summary>
    /// An <see cref="ObjectId"/> that names an object of type <typeparamref name="T"/>.
    /// Two ids are equal when they name the same object.
    /// </summary>
    public struct ObjectId<T> : IEquatable<ObjectId<T>> where T : DBObject
    {
        public ObjectId(ObjectId objectId)
        {
            OId = objectId;
        }

        public static ObjectId<T> Null => default(ObjectId<T>);

        /// <summary>The untyped id.</summary>
        public ObjectId OId { get; }

        public bool IsNull => OId.IsNull;

        /// <summary>Opens the object in the transaction; throws <see cref="InvalidCastException"/> when it is no <typeparamref name="T"/>.</summary>
        public T GetObject(Transaction transaction, OpenMode openMode = OpenMode.ForRead) =>
            (T)transaction.GetObject(OId, openMode);

        public static explicit operator ObjectId<T>(ObjectId objectId) => new ObjectId<T>(objectId);

        public static implicit operator ObjectId(ObjectId<T> objectId) => objectId.OId;

        public static bool operator ==(ObjectId<T> a, ObjectId<T> b) => a.Equals(b);

        public static bool operator !=(ObjectId<T> a, ObjectId<T> b) => !a.Equals(b);

        public bool Equals(ObjectId<T> other) => OId == other.OId;

        public override bool Equals(object obj) => obj is ObjectId<T> other && Equals(other);

        public override int GetHashCode() => OId.GetHashCode();

        public override string ToString() => OId.ToString();
    }
}
