using IXRARIX.Core;
using IXRARIX.Data;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Units;
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Media.Media3D;
using System.Windows;

namespace IXRARIX.ConcreteSection.Data.Loads
{
    /// <summary>
    /// This represents a single load case that may be applied to a section.
    /// </summary>
    public class Load : BaseData
    {
        /// <summary>
        /// This static hook is shared by every load; when it is null, CreateVisual does nothing.
        /// </summary>
        public static Action<Load> GraphicsFactory;
        private ServiceCase mParent;//The case that owns this load.
        private double mAxial;//The axial load.
        private double mMx; //The bending moment about x.
        private double mMy; //The bending moment about y.

        /// <summary>
        /// Default constructor.
        /// </summary>
        public Load()
            :
            base("load")
        {
            mParent = null;
            mAxial = 0.0;
            mMx = 0.0;
            mMy = 0.0;
        }
        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="load">The load copied.</param>
        public Load(Load load)
            :
            base(load)
        {
            Debugging.AssertObject(load, "load sent to Load");
            // The copy shares the same parent case instead of receiving a copy of it.
            mParent = load.mParent;
            Copy(load);

        }
        /// <summary>
        /// Gets and sets the axial load.
        /// </summary>
        public double Axial
        {
            get { return mAxial; }
            set
            {
                // Every setter calls CheckID before changing a value, and Scale does the same.
                CheckID();
                mAxial = value;
            }
        }
        /// <summary>
        /// Gets and sets the Mx.
        /// </summary>
        public double Mx
        {
            get { return mMx; }
            set
            {
                CheckID();
                mMx = value;
            }
        }
        /// <summary>
        /// Gets and sets the My.
        /// </summary>
        public double My
        {
            get { return mMy; }
            set
            {
                CheckID();
                mMy = value;
            }
        }
        /// <summary>
        /// Gets whether all the load quantities are zero.
        /// </summary>
        public bool IsZero
        {
            // Each component is compared through IsZero instead of with exact equality.
            get { return Axial.IsZero() && Mx.IsZero() && My.IsZero(); }
        }
        /// <summary>
        /// Copies the data from one to this.
        /// </summary>
        /// <param name="toCopy">What is to be copied.</param>
        private void Copy(Load toCopy)
        {
            mAxial = toCopy.mAxial;
            mMx = toCopy.mMx;
            mMy = toCopy.mMy;
        }
        /// <summary>
        /// Used to adjust the factor of safety.
        /// </summary>
        /// <param name="factor">multiplier needed to adjust.</param>
        /// <param name="increment">term added after scaling.</param>
        public void Scale(double factor, double increment)
        {
            CheckID();
            // The same factor and increment are applied to all three components; for example, an
            // axial of 10 with factor 1.5 and increment 2 becomes 17.
            mAxial *= factor;
            mAxial += increment;
            mMx *= factor;
            mMx += increment;
            mMy *= factor;
            mMy += increment;
        }
        /// <summary>
        /// Gets and sets the parent of this load case.
        /// </summary>
        public ServiceCase Parent
        {
            get { return mParent; }
            set
            {
                mParent = value;
            }
        }
        /// <summary>
        /// applies the project to the load.
        /// </summary>
        /// <param name="idata">The data sent in.</param>
        public override void PrivateProjectAssignment(IBaseData idata)
        {
            // Copy reads the other load's fields, so a template that is not a Load fails at the
            // copy. The parent is not copied, so the load stays in its case.
            Load data = idata as Load;
            base.PrivateProjectAssignment(data);
            // copy all the data from one another.
            Copy(data);
        }
        /// <summary>
        /// A load currently never reports itself as invalid.
        /// </summary>
        public override string IsValid()
        {
            return null;
        }
        protected override void CreateVisual(){
            GraphicsFactory?.Invoke(this);
        }
        /// <summary>
        /// Writes the data to a file.
        /// </summary>
        /// <param name="stream">Where to write the data.</param>
        public override void Write(BinaryWriter stream)
        {
            // always put this identifier first!
            stream.Write(20171121);
            // The stamp is written before and after the body; Read checks both, so the order of
            // fields must match on both sides.
            base.Write(stream);
            // get the id of the load case.
            stream.Write(mParent.ID);
            // write all the data used for loads
            stream.Write(mAxial);
            // The order axial, Mx, My must match the order Read uses.
            stream.Write(mMx);
            stream.Write(mMy);
            stream.Write(20171121);
        }
        /// <summary>
        /// Reads the data to a file.
        /// </summary>
        /// <param name="stream">Where to read the data.</param>
        public override void Read(BinaryReader stream, IReadReference project)
        {
            // always examine this identifier first!
            int number = ReadFile.CheckVersion(stream, "Load", 20171121);
            // The parent is stored as the case ID and resolved through the project, so the owning
            // case has to be registered before its load is read.
            base.Read(stream, project);
            mParent = project.ReadProjectID<ServiceCase>(stream);
            // read all the data used for loads
            mAxial = stream.ReadDouble();
            // need to negate this for old versions.
            if (number < 20171121)
                mAxial *= -1.0;
            // Only the axial value changes sign for older files; Mx and My are read as stored.
            mMx = stream.ReadDouble();
            mMy = stream.ReadDouble();
            // check the versions
            ReadFile.DoubleCheckVersion(stream, number);
        }
    }
}
