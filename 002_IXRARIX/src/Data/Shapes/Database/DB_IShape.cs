using IXRARIX.Data.Shapes.Parametric;

namespace IXRARIX.Data.Shapes.Database
{
    /// <summary>
    /// A rolled I shape of the library, drawn without its fillets.
    /// </summary>
    public class DB_IShape : DB_Base
    {
        /// <summary>
        /// The W10X49 (ASTM A992) taken when the library holds no I shape.
        /// </summary>
        public static readonly DB_IShape Default = new DB_IShape(@"IXRARIX\W Shapes\W10X49", "W10X49", "A992", new IShape());

        public DB_IShape(string path, string name, string defaultMaterial, IShape geometry)
            : base(path, name, defaultMaterial, geometry)
        {
        }
    }
}
