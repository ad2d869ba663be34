using System.IO;

using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Data;

namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// A note the user puts on a view. An absolute note stays at its location; a relative note is
    /// attached to a model object and placed at the object's annotation point moved by its
    /// location, and it goes when the object is deleted.
    /// </summary>
    public class StickeyNote : BaseData
    {
        public enum NoteType
        {
            Absolute2D,
            Absolute3D,
            Relative2D,
            Relative3D
        }

        public enum NoteView
        {
            AllViewsNote,
            ModelViewNote,
            ResultViewNote
        }

        const int CurrentVersion = 20250701;

        private string mText;
        private Point3D mLocation;
        private StructureObject mAttachedTo;
        private NoteType mType;
        private NoteView mViewType;

        public StickeyNote() :
            base("note")
        {
            mText = string.Empty;
            mLocation = new Point3D();
        }

        public StickeyNote(string name, string text, IPoint3D location, StructureObject attachedTo, NoteType type, NoteView viewType) :
            base(name)
        {
            mText = text;
            mLocation = new Point3D(location);
            mType = type;
            mViewType = viewType;
            Attach(attachedTo);
        }

        public StickeyNote(StickeyNote note) :
            base(note)
        {
            Copy(note);
        }

        public string Text
        {
            get { return mText; }
            set { CheckID(); mText = value; }
        }

        /// <summary>
        /// Where the note is; for a relative note, the offset from its object's annotation point.
        /// </summary>
        public IPoint3D Location
        {
            get { return mLocation; }
            set { CheckID(); mLocation = new Point3D(value); }
        }

        public StructureObject AttachedTo => mAttachedTo;

        public NoteType Type => mType;

        public NoteView ViewType => mViewType;

        public bool IsRelative => mType == NoteType.Relative2D || mType == NoteType.Relative3D;

        /// <summary>
        /// The note's place in the model: its location, moved to the attached object's
        /// annotation point for a relative note.
        /// </summary>
        public IPoint3D Position
        {
            get
            {
                var basePoint = IsRelative ? mAttachedTo?.AnnotationPoint : null;
                return basePoint == null ? mLocation : new Point3D(basePoint.X + mLocation.X, basePoint.Y + mLocation.Y, basePoint.Z + mLocation.Z);
            }
        }

        public override string IsValid()
        {
            if (string.IsNullOrWhiteSpace(mText))
                return "A note needs a text.";
            if (IsRelative && mAttachedTo == null)
                return "A relative note needs an object to attach to.";
            return null;
        }

        public override void PrivateProjectAssignment(IBaseData idata)
        {
            var note = idata as StickeyNote;
            base.PrivateProjectAssignment(note);
            Copy(note);
        }

        private void Copy(StickeyNote note)
        {
            mText = note.mText;
            mLocation = new Point3D(note.mLocation);
            mType = note.mType;
            mViewType = note.mViewType;
            Attach(note.mAttachedTo);
        }

        private void Attach(StructureObject attachedTo)
        {
            StopObservingAll();
            mAttachedTo = attachedTo;
            Observe(mAttachedTo);
        }

        public override void Write(BinaryWriter stream)
        {
            stream.Write(CurrentVersion);
            base.Write(stream);
            stream.Write(mText ?? string.Empty);
            mLocation.Write(stream);
            stream.Write(mAttachedTo?.ID ?? -1);
            stream.Write((int)mType);
            stream.Write((int)mViewType);
            stream.Write(CurrentVersion);
        }

        /// <summary>
        /// The attached object is found by its ID, so the model must have been read first.
        /// </summary>
        public override void Read(BinaryReader stream, IReadReference project)
        {
            int version = ReadFile.CheckVersion(stream, "StickeyNote", CurrentVersion);
            base.Read(stream, project);
            mText = stream.ReadString();
            mLocation = new Point3D();
            mLocation.Read(stream);
            int attachedID = stream.ReadInt32();
            mType = (NoteType)stream.ReadInt32();
            mViewType = (NoteView)stream.ReadInt32();
            ReadFile.DoubleCheckVersion(stream, version);
            Attach(attachedID < 0 ? null : project.FindObjectByID<StructureObject>(attachedID));
        }
    }
}
