using IXRARIX.Core;
using IXRARIX.Data;
using IXRARIX.Data.Load;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Units;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
namespace IXRARIX.ConcreteSection.Data.Loads
{
    /// <summary>
    /// This is the section implementation of a service case.
    /// </summary>
    [DebuggerDisplay("{Name}, {LoadSource}, {LoadCount} Loads")]
    public class ServiceCase : BaseData, IServiceCase, IID
    {
        /// <summary>
        /// A case holds at most one load. When the field is null the case is empty, and LoadCount
        /// reports 0 or 1.
        /// </summary>
        private Load mLoad;
        private LoadSource mLoadSource;//The source of the load.
        private bool mIncludeInBuildingCodes;//Whether to include this in the building codes.
        private bool mIsUserDefined;//Whether this is a user defined case.
        private int mLoadPattern;//The load pattern.


        /// <summary>
        /// Default constructor.
        /// </summary>
        public ServiceCase()
            :
            this("new service case", LoadSource.Dead_Loads, false)
        {
        }
        /// <summary>
        /// C'tor...
        /// </summary>
        /// <param name="name"></param>
        /// <param name="source"></param>
        /// <param name="isUserDefined"></param>
        public ServiceCase(string name, LoadSource source, bool isUserDefined)
            :
            base(name)
        {
            // A new case starts empty and is included in building codes by default.
            mLoad = null;
            mLoadSource = source;
            mIncludeInBuildingCodes = true;
            mLoadPattern = 0;
            mIsUserDefined = isUserDefined;
        }
        /// <summary>
        /// Copy constructor. You have to use this interface when using a writable collection.
        /// </summary>
        /// <param name="toCopy">The object to be copied.</param>
        public ServiceCase(ServiceCase toCopy)
            :
            base(toCopy)
        {
            // The load is not copied, so a copied case starts empty.
            Copy(toCopy);
        }
        /// <summary>
        /// Information whether the load is empty or not.
        /// </summary>
        public string NameWithStatus
        {
            // An empty case shows a marker in front of its name.
            get { return (IsEmpty ? "Ø: " + Name : Name); }
        }
        /// <summary>
        /// Gets whether this service case empty or not.
        /// </summary>
        public bool IsEmpty
        {
            get { return mLoad == null; }
        }
        /// <summary>
        /// Gets the load of this service case.
        /// </summary>
        public Load Load
        {
            get { return mLoad; }
        }
        /// <summary>
        /// The number of loads in this case.
        /// </summary>
        int IServiceCase.LoadCount
        {
            // AddLoad refuses a second load, so the count is never more than 1.
            get { return IsEmpty ? 0 : 1; }
        }
        /// <summary>
        /// Through IServiceCase, this case always reports that it is not included in analysis.
        /// </summary>
        bool IServiceCase.IncludeInAnalysis { get { return false; } }
        /// <summary>
        /// Gets and sets the load source of this service case.
        /// </summary>
        public LoadSource LoadSource
        {
            get { return mLoadSource; }
            set
            {
                CheckID();
                mLoadSource = value;
            }
        }
        /// <summary>
        /// Gets and sets whether this service case should be included in the building codes.
        /// </summary>
        public bool IncludeInBuildingCodes 
        {
            get { return mIncludeInBuildingCodes; }
            set
            {
                CheckID();
                mIncludeInBuildingCodes = value;
            }
        }
        /// <summary>
        /// Gets whether this is a load pattern.
        /// </summary>
        public bool IsLoadPattern { get { return LoadPattern != 0; } }
        /// <summary>
        /// Gets and sets the load pattern. 0 means not a load pattern.
        /// </summary>
        public int LoadPattern
        {
            // A directional source always reports no load pattern, whatever value is stored.
            get { return IsDirectional ? 0 : mLoadPattern; }
            set
            {
                CheckID();
                mLoadPattern = value; 
            }
        }
        /// <summary>
        /// Gets whether this is a directional load.
        /// </summary>
        public bool IsDirectional { get { return LoadUtilities.IsDirectionalSource(mLoadSource); } }
        /// <summary>
        /// Returns the information for the service case.
        /// </summary>
        public string Information 
        {
            get
            {
                string result = "No Load";
                if (Load != null)
                {
                    var load = Load;
                    result = " Axial: " + Unit.show(ETUnit.FORCE_UNIT, load.Axial, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.SHOW_UNIT) + ",";
                    result += " Mx: " + Unit.show(ETUnit.MOMENT_UNIT, load.Mx, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.SHOW_UNIT) + ",";
                    result += " My: " + Unit.show(ETUnit.MOMENT_UNIT, load.My, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.SHOW_UNIT) + ".";
                }
                return result;
            }
        }
        /// <summary>
        /// Gets whether this service case is user defined or not.
        /// </summary>
        public bool IsUserDefined { get { return mIsUserDefined; } }
        /// <summary>
        /// The name for the load source.
        /// </summary>
        public string LoadSourceName
        {
            get
            {
                return LoadUtilities.LoadSourceNameLong(LoadSource);
            }
        }
        /// <summary>
        /// Adds a load to the system internals. This should also should create the change structure.
        /// </summary>
        /// <param name="load">The load to add.</param>
        /// <param name="change">How to describe the change.</param>
        public void AddLoad(Load load, Change change)
        {
            Debugging.AssertObject(load, "load sent to AddLoad");
            // Only an empty case accepts a load; otherwise the error is set and the case does not
            // change.
            change.ErrorMsg = (IsEmpty ? load.IsValid() : "Only one load per load case.");
            // check to see if we should assign
            if (change.ErrorMsg == null)
            {
                mLoad = load;
                // The load's parent is set here so that writing the load can store this case's ID.
                load.Parent = this;
                change.Add(load);
            }
        }
        /// <summary>
        /// Modifies a load in the system.
        /// </summary>
        /// <param name="original">The original load.</param>
        /// <param name="template">The data to use for modification.</param>
        /// <param name="change">The data needed to describe the change for the user.</param>
        public void ModifyLoad(Load original, Load template, Change change)
        {
            // The template must already belong to this case, because the modification copies only
            // the values and not the parent.
            Debugging.AssertCondition(original == mLoad, "Load sent to the wrong case for modification.");
            Debugging.AssertCondition(template.Parent == this, "Modifying a load should not change its parent load case.");
            change.ErrorMsg = template.IsValid();
            if (change.ErrorMsg == null)
            {
                // The values are copied into the existing load so that references to it stay
                // valid.
                original.PrivateProjectAssignment(template);
                change.ErrorMsg = original.IsValid();
                if (change.ErrorMsg == null)
                    change.Modify(original);
            }
        }
        /// <summary>
        /// Deletes a load from the system.
        /// </summary>
        public void DeleteLoad()
        {
            // The load's Parent is not cleared here.
            mLoad = null;
        }
        /// <summary>
        /// Is this a valid load case.
        /// </summary>
        /// <returns>null if valid, the error message if it is not.</returns>
        public override string IsValid()
        {
            // An empty case counts as valid.
            return mLoad?.IsValid();
        }
        public override void PrivateProjectAssignment(IBaseData idata)
        {
            // Copy reads the other case's fields, so a value that is not a ServiceCase fails at
            // the copy. The load is left as it was.
            ServiceCase data = idata as ServiceCase;
            base.PrivateProjectAssignment(data);
            // copy all the data from one another.
            Copy(data);
        }
        /// <summary>
        /// Copies all the data from one service case to another.
        /// </summary>
        /// <param name="toCopy">What to copy.</param>
        private void Copy(ServiceCase toCopy)
        {
            // The load is not part of this copy.
            mLoadSource = toCopy.mLoadSource;
            mIncludeInBuildingCodes = toCopy.mIncludeInBuildingCodes;
            mLoadPattern = toCopy.mLoadPattern;
            mIsUserDefined = toCopy.mIsUserDefined;
        }
        /// <summary>
        /// Writes this object to a file.
        /// </summary>
        /// <param name="stream">The file to write the data to.</param>
        public override void Write(BinaryWriter stream)
        {
            // always put this identifier first!
            stream.Write(20171020);
            base.Write(stream);
            // A null marker is written so that an empty case reads back as empty.
            ReadFile.WriteNull(mLoad, () => mLoad.Write(stream), stream);
            stream.Write((int)mLoadSource);
            stream.Write(mIncludeInBuildingCodes);
            stream.Write(mLoadPattern);
            stream.Write(mIsUserDefined);
            stream.Write(20171020);
        }
        /// <summary>
        /// Reads this object from a file.
        /// </summary>
        /// <param name="stream">The file to read the data from.</param>
        public override void Read(BinaryReader stream, IReadReference project)
        {
            // always examine this identifier first!
            int number = ReadFile.CheckVersion(stream, "LoadCase", 20171020);
            // This case is registered with the project before its load is read, so the load can
            // resolve its parent ID.
            base.Read(stream, null);
            project.SetObject(this);
            mLoad = ReadFile.ReadNull(() => { Load load = new Load(); load.Read(stream, project); return load; }, stream);
            // The remaining fields must be read in the same order Write uses.
            mLoadSource = (LoadSource)stream.ReadInt32();
            mIncludeInBuildingCodes = stream.ReadBoolean();
            mLoadPattern = stream.ReadInt32();
            mIsUserDefined = stream.ReadBoolean();
            // check the versions
            ReadFile.DoubleCheckVersion(stream, number);
        }
    }
}
