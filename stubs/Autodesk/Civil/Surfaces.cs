// Stand-in for the AutoCAD / Civil 3D API (surfaces of Autodesk.Civil.DatabaseServices): written from what the project calls.
// A surface of the drawing is read for its kind (its class) and its name only.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.ApplicationServices
{
    public sealed partial class CivilDocument
    {
        public ObjectIdCollection GetSurfaceIds() => IdsOf<DatabaseServices.Surface>();
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public abstract partial class Surface : Entity { }

    public partial class TinSurface : Surface { }

    public partial class GridSurface : Surface { }

    public partial class TinVolumeSurface : Surface { }

    public partial class GridVolumeSurface : Surface { }
}
