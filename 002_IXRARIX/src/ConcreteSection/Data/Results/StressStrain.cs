namespace IXRARIX.ConcreteSection.Data.Results {
    /// <summary>
    /// The results of each surface in the mesh.
    /// </summary>
    public class StressStrain : Core.Interfaces.IPoint3D {
        private readonly double mStress;
        private readonly double mStrain;
        private readonly double mX;
        private readonly double mY;

        /// <summary>
        /// Stress at the given surface.
        /// </summary>
        public double Stress {
            get { return mStress; }
        }

        /// <summary>
        /// Strain at the given surface.
        /// </summary>
        public double Strain {
            get { return mStrain; }
        }

        public double X {
            get { return mX; }
        }

        public double Y {
            get { return mY; }
        }

        /// <summary>
        /// Mesh results lie in the section plane, so Z is always 0 for IPoint3D consumers. The
        /// member is implemented explicitly, so callers only see it through the interface.
        /// </summary>
        double Core.Interfaces.IPoint3D.Z {
            get { return 0; }
        }

        /// <summary>
        /// X and Y give where the stress and strain were sampled. They are needed because this type
        /// acts as a point in IPoint3D.
        /// </summary>
        public StressStrain( double stress, double strain, double x, double y ) {
            mStress = stress;
            mStrain = strain;
            mX = x;
            mY = y;
        }
    }
}
