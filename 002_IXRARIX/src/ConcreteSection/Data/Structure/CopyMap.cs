/*
 * Records, for each copied vertex, area and reinforcement, the original object paired with its new
 * copy. It keeps one list per kind, and the constructor creates all three empty.
 */
using System.Collections.Generic;
using IXRARIX.Data;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class CopyItem<T> where T : BaseData
    {
        public T Original;
        public T New;
    }

    public class CopyMap
    {
        public readonly List<CopyItem<Vertex>> Vertices;
        public readonly List<CopyItem<Area>> Areas;
        public readonly List<CopyItem<Reinforcement>> Reinforcement;

        public CopyMap()
        {
            Vertices = new List<CopyItem<Vertex>>();
            Areas = new List<CopyItem<Area>>();
            Reinforcement = new List<CopyItem<Reinforcement>>();
        }
    }
}
