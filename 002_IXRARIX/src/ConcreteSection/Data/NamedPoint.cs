using IXRARIX.Core.Interfaces;

namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// A named location of the model (a bar or a vertex) offered as a base point of a copy.
    /// </summary>
    public class NamedPoint : IPoint3D
    {
        public NamedPoint(string name, double x, double y, bool isSelected)
        {
            Name = name;
            X = x;
            Y = y;
            IsSelected = isSelected;
        }

        public string Name { get; }
        public double X { get; }
        public double Y { get; }
        public double Z => 0.0;
        public bool IsSelected { get; }

        public override string ToString() => Name;
    }
}
