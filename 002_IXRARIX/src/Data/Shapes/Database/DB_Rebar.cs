using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.Design.Members.Concrete;

namespace IXRARIX.Data.Shapes.Database
{
    /// <summary>
    /// A reinforcing bar of the library: a circle of the bar's nominal diameter.
    /// </summary>
    public class DB_Rebar : DB_Base
    {
        public DB_Rebar(string path, string name, string defaultMaterial, RebarSize size)
            : base(path, name, defaultMaterial, new CircleShape(Rebar.RebarDiameter(size)))
        {
        }
    }
}
