// Stand-in for the AutoCAD / Civil 3D API (bodies and sub-entity names of Autodesk.AutoCAD.DatabaseServices): written from what the project calls.
namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>A body (a solid without a history): what the drawing holds of it is its layer and colour.</summary>
    public partial class Body : Entity { }

    /// <summary>The path to a sub-entity of an entity (only named as a type by the project).</summary>
    public partial struct FullSubentityPath { }

    public partial struct SubentityId { }
}
