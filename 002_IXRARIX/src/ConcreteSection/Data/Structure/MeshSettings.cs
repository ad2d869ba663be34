/*
 * Stores four meshing options as project data and saves them to and loads them from a binary
 * stream. The options are self weight, membrane-only, size override and maximum element area. Each
 * setter calls CheckID before it changes its field. The copy constructor and project assignment
 * both go through Copy. Write and Read must keep the same field order between matching version
 * markers.
 */
using System.IO;
using IXRARIX.Core.Interfaces;
using IXRARIX.Data;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class MeshSettings : BaseData
    {
        private bool mIncludeSelfWeight;
        private bool mMembraneOnly,
        mOverrideSize;

        private double mMaxElementArea;


        public MeshSettings() : base("settings")
        {
            mMembraneOnly = false;
            mOverrideSize = false;

            // The default maximum element area is 10.0. IsValid accepts zero and rejects only
            // negative values.
            mMaxElementArea = 10.0;
            
            mIncludeSelfWeight = true;
        }

        public MeshSettings(MeshSettings toCopy) : base(toCopy)
        {
            Copy(toCopy);
        }

        public override string IsValid()
        {
            if (mMaxElementArea < 0)
            {
                return "Element Area cannot be negative.";
            }
            return null;
        }

        public override void PrivateProjectAssignment(IBaseData idata)
        {
            MeshSettings data = idata as MeshSettings;

            // The base assignment runs first; then all four fields are copied from the given
            // settings.
            base.PrivateProjectAssignment(data);

            Copy(data);
        }

        public bool IncludeSelfWeight
        {
            get { return mIncludeSelfWeight; }
            set
            {
                CheckID();
                mIncludeSelfWeight = value;
            }
        }

        public bool MembraneOnly
        {
            get { return mMembraneOnly; }
            set { CheckID(); mMembraneOnly = value; }
        }

        public bool OverrideSize
        {
            get { return mOverrideSize; }
            set { CheckID(); mOverrideSize = value; }
        }

        public double MaxElementArea
        {
            get { return mMaxElementArea; }
            set { CheckID(); mMaxElementArea = value; }
        }

        public override void Write(BinaryWriter stream)
        {
            // The same version marker is written before the base data and again at the end, where
            // Read checks it with DoubleCheckVersion.
            stream.Write(20170622);
            
            base.Write(stream);
            
            stream.Write(mIncludeSelfWeight);
            stream.Write(mMembraneOnly);
            stream.Write(mOverrideSize);
            stream.Write(mMaxElementArea);
            stream.Write(20170622);
        }

        public override void Read(BinaryReader stream, IReadReference project)
        {
            int version = ReadFile.CheckVersion(stream, "MeshSettings", 20170622);

            base.Read(stream, project);

            // Streams older than 20160620 hold a material record here, after the base data. It is
            // read and dropped so that the fields that follow line up.
            if (version < 20160620)
            {
                IXRARIX.Data.Materials.MaterialFactory.Read(stream);
            }

            // The read order must match Write: three booleans, then the double.
            mIncludeSelfWeight = stream.ReadBoolean();
            mMembraneOnly = stream.ReadBoolean();
            mOverrideSize = stream.ReadBoolean();
            mMaxElementArea = stream.ReadDouble();

            ReadFile.DoubleCheckVersion(stream, version);
        }

        private void Copy(MeshSettings toCopy)
        {
            mMembraneOnly = toCopy.mMembraneOnly;
            mOverrideSize = toCopy.mOverrideSize;
            mMaxElementArea = toCopy.mMaxElementArea;
            mIncludeSelfWeight = toCopy.mIncludeSelfWeight;
        }

    }
}
