using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Data.Meshing
{
    /// <summary>
    /// What the mesher reads: the model and the project's mesh refinement, the number of elements
    /// the concrete is to be cut into where no area asks for its own size.
    /// </summary>
    public class MeshingInput
    {
        public MeshingInput(IReadonlyModel model, double refinement)
        {
            Debugging.AssertObject(model, "model sent to MeshingInput");

            Model = model;
            Refinement = refinement;
        }

        public IReadonlyModel Model { get; }

        public double Refinement { get; }
    }
}
