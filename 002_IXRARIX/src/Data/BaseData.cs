using System.Collections.Generic;
using System.IO;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data
{
    /// <summary>
    /// Base of every project object: its project-wide ID, its name, its selection, its visual and
    /// the objects that depend on it (its observers).
    /// </summary>
    /// <remarks>
    /// An object gets its ID when the project registers it; until then the ID is -1. A registered
    /// object is changed only through the project (PrivateProjectAssignment from a template), so
    /// every setter calls CheckID first.
    /// </remarks>
    public abstract class BaseData : IBaseData
    {
        private const int CurrentVersion = 20170622;

        private int mID;
        private string mName;
        private bool mIsSelected;
        private bool mSuppressIDCheck;
        private object mVisual;
        private readonly List<BaseData> mObservers;
        private System.Action mLeaveCollection;

        protected BaseData(string name)
        {
            mID = -1;
            mName = name;
            mObservers = new List<BaseData>();
        }

        /// <summary>
        /// A copy is a template: it has the name of toCopy but no ID, no selection and no visual.
        /// </summary>
        protected BaseData(BaseData toCopy)
            : this(toCopy.mName)
        {
        }

        #region Identity

        public int ID => mID;

        public string Name
        {
            get { return mName; }
            set
            {
                CheckID();
                mName = value;
            }
        }

        /// <summary>
        /// Returns null when the object is valid, otherwise a message for the user.
        /// </summary>
        public abstract string IsValid();

        /// <summary>
        /// Reports a direct change of a registered object; the project changes its objects only
        /// through templates, unless it suppresses the check for a move it makes itself.
        /// </summary>
        protected void CheckID()
        {
            Debugging.AssertCondition(mID < 0 || mSuppressIDCheck, "A project object (" + mName + ", ID " + mID + ") was changed outside the project.");
        }

        public void PrivateProjectSuppressIDCheck(bool suppress)
        {
            mSuppressIDCheck = suppress;
        }

        public void PrivateProjectSetID(int id)
        {
            mID = id;
        }

        /// <summary>
        /// Takes the values of a template into this registered object; the ID stays.
        /// </summary>
        public virtual void PrivateProjectAssignment(IBaseData idata)
        {
            mName = idata.Name;
        }

        /// <summary>
        /// The object leaves the project: it leaves its collection, loses its ID, its selection and its visual, and stops
        /// observing the objects it depended on.
        /// </summary>
        public virtual void PrivateProjectDelete()
        {
            mLeaveCollection?.Invoke();
            mLeaveCollection = null;
            mID = -1;
            mIsSelected = false;
            mVisual = null;
            StopObservingAll();
        }

        /// <summary>
        /// Set by the collection that holds the object, so a deleted object leaves it.
        /// </summary>
        public void PrivateProjectSetCollection(System.Action leave)
        {
            mLeaveCollection = leave;
            foreach (var subject in mSubjects)
            {
                if (!subject.mObservers.Contains(this))
                    subject.mObservers.Add(this);
            }
        }

        /// <summary>
        /// Only objects held by a collection of the project take part; a template depends on no
        /// object.
        /// </summary>
        private bool IsInProject => mLeaveCollection != null;

        #endregion

        #region Selection

        public virtual bool IsSelected => mIsSelected;

        /// <summary>
        /// True when selecting this object selects another one instead.
        /// </summary>
        public virtual bool DefersSelection => false;

        public virtual void PrivateProjectSelect(SelectAction action)
        {
            switch (action)
            {
                case SelectAction.Select:
                    mIsSelected = true;
                    break;
                case SelectAction.Unselect:
                    mIsSelected = false;
                    break;
                default:
                    mIsSelected = !mIsSelected;
                    break;
            }
        }

        #endregion

        #region Visual

        /// <summary>
        /// Builds the visual through the graphics hook of the derived class, which hands it back
        /// with SetVisual.
        /// </summary>
        protected virtual void CreateVisual()
        {
        }

        public bool HasVisual => mVisual != null;

        /// <summary>
        /// The graphic of this object; made on first use.
        /// </summary>
        public object Visual
        {
            get
            {
                if (mVisual == null)
                    CreateVisual();
                return mVisual;
            }
        }

        public void SetVisual(object visual)
        {
            mVisual = visual;
        }

        /// <summary>
        /// Drops the graphic, so the next read of Visual builds a new one.
        /// </summary>
        public void ResetVisual() => mVisual = null;

        /// <summary>
        /// Set by the visual as it is shown or hidden.
        /// </summary>
        public bool IsGraphicsVisible { get; set; }

        #endregion

        #region Observers

        private readonly List<BaseData> mSubjects = new List<BaseData>();

        /// <summary>
        /// Makes this object depend on subject: deleting subject deletes this object, and changing
        /// subject changes it. The link holds while this object is in a collection of the project.
        /// </summary>
        protected void Observe(BaseData subject)
        {
            if (subject == null || mSubjects.Contains(subject))
                return;
            mSubjects.Add(subject);
            if (IsInProject)
                subject.mObservers.Add(this);
        }

        protected void StopObservingAll()
        {
            foreach (var subject in mSubjects)
                subject.mObservers.Remove(this);
            mSubjects.Clear();
        }

        public IEnumerable<BaseData> GetObservers() => mObservers;

        /// <summary>
        /// Every object that depends on this one, directly or through others, goes with it.
        /// </summary>
        public NotificationResult NotifyDelete()
        {
            var result = new NotificationResult();
            CollectObservers(this, result.ObserversToRemove);
            return result;
        }

        /// <summary>
        /// Every object that depends on this one changes with it; those that are no longer valid
        /// afterwards are broken.
        /// </summary>
        public NotificationResult NotifyModify()
        {
            var result = new NotificationResult();
            var all = new List<BaseData>();
            CollectObservers(this, all);
            foreach (var o in all)
            {
                if (o.IsValid() != null)
                    result.BrokenObservers.Add(o);
                else
                    result.ModifiedObservers.Add(o);
            }
            return result;
        }

        private static void CollectObservers(BaseData subject, List<BaseData> found)
        {
            foreach (var o in subject.mObservers)
            {
                if (!found.Contains(o))
                {
                    found.Add(o);
                    CollectObservers(o, found);
                }
            }
        }

        #endregion

        #region Persistence

        /// <summary>
        /// Writes the ID and the name between two version stamps.
        /// </summary>
        public virtual void Write(BinaryWriter stream)
        {
            stream.Write(CurrentVersion);
            stream.Write(mID);
            stream.Write(mName ?? string.Empty);
            stream.Write(CurrentVersion);
        }

        public virtual void Read(BinaryReader stream, IReadReference project)
        {
            int version = ReadFile.CheckVersion(stream, "BaseData", CurrentVersion);
            mID = stream.ReadInt32();
            mName = stream.ReadString();
            ReadFile.DoubleCheckVersion(stream, version);
        }

        #endregion

        public override string ToString() => mName;
    }
}
