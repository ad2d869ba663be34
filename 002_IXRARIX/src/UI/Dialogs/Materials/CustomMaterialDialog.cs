using System;
using IXRARIX.Data.Materials;

namespace IXRARIX.UI.Dialogs.Materials
{
    /// <summary>
    /// Defines a material of the user's own. The program says at start which material a new one
    /// starts from and which library materials it can use.
    /// </summary>
    public static class CustomMaterialDialog
    {
        private static BaseMaterial sDefaultMaterial;
        private static Func<BaseMaterial, bool> sProgramMaterials;

        /// <param name="defaultMaterial">The material a custom one starts from when there is no other.</param>
        /// <param name="programMaterials">True for a material the program can use.</param>
        public static void SetProgramMaterialDefaults(BaseMaterial defaultMaterial, Func<BaseMaterial, bool> programMaterials)
        {
            sDefaultMaterial = defaultMaterial;
            sProgramMaterials = programMaterials;
        }

        /// <summary>
        /// True for a material the program can use (every material until the program says).
        /// </summary>
        public static bool IsProgramMaterial(BaseMaterial material)
        {
            return sProgramMaterials == null || sProgramMaterials(material);
        }

        /// <summary>
        /// The material defined from start (or the program's default), or null when cancelled.
        /// </summary>
        public static BaseMaterial ShowCustomMaterial(BaseMaterial start)
        {
            var data = new UICustomMaterial(start ?? sDefaultMaterial ?? Concrete.Default);
            var dialog = new InspectorDialog("Custom Material", null, data);
            return dialog.ShowDialog() == true ? data.ToMaterial() : null;
        }
    }
}
