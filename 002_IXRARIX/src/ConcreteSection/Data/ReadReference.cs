/*
 * Holds the objects restored from a binary project stream, keyed by their integer ID, so that
 * later reads can turn a stored ID back into its object. Objects are registered with SetObject as
 * they are read. ReadProjectID and FindObjectByID resolve references afterwards, so a referenced
 * object must be registered before anything that points to it is resolved. Errors and warnings
 * raised while reading are collected in order, and Add merges two references into a new one.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using IXRARIX.Core;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Data;
using IXRARIX.Data.Materials;

namespace IXRARIX.ConcreteSection.Data
{
    public class ReadReference : IReadReference
    {
        private readonly List<string> mErrorMessages;
        private readonly List<string> mWarningMessages;
        /// <summary>
        /// Maps each ID to a single object.
        /// </summary>
        private readonly Dictionary<int, IID> mObjects;
        private Steel mLegacyReinforcement;

        public Steel LegacyReinforcement
        {
            get { return mLegacyReinforcement; }
            set { mLegacyReinforcement = value; }
        }

        public ReadReference()
        {
            mErrorMessages = new List<string>();
            mWarningMessages = new List<string>();
            mObjects = new Dictionary<int, IID>();
            LegacyReinforcement = Steel.Default;
        }

        /// <summary>
        /// The public constructor runs first; this constructor then replaces the empty map with the
        /// given one. The message lists and LegacyReinforcement start fresh.
        /// </summary>
        private ReadReference(Dictionary<int, IID> objects)
            : this()
        {
            mObjects = objects;
        }

        public T FindObjectByID<T>(int objectID) where T : class, IID
        {
            // Throws if the ID is absent or if the stored object is not a T.
            return (T)mObjects[objectID];
        }

        public IEnumerable<T> ObjectsByType<T>() where T : class, IID
        {
            List<T> ret = new List<T>();

            foreach (var obj in mObjects.Values)
            {
                // Only exact type matches are returned; subclasses of T are left out.
                if (obj.GetType() == typeof(T))
                {
                    ret.Add(obj as T);
                }
            }

            return ret;
        }

        public T ReadProjectID<T>(BinaryReader stream) where T : class, IID
        {
            int objectID = stream.ReadInt32();

            return FindObjectByID<T>(objectID);
        }

        public IEnumerable<BaseData> GetObjectsByType(Type t)
        {
            List<BaseData> ret = new List<BaseData>();

            // The foreach casts each value to BaseData, so any value that is not a BaseData
            // throws.
            foreach (BaseData obj in mObjects.Values)
            {
                if (obj.GetType() == t)
                {
                    ret.Add(obj);
                }
            }

            return ret;

        }

        public void SetObject(IID obj)
        {
            // Registering the same instance again does nothing. A different object with an
            // existing ID makes Add throw.
            if (mObjects.ContainsKey(obj.ID) && mObjects[obj.ID] == obj)
                return;

            mObjects.Add(obj.ID, obj);

        }

        public ReadReference Add(ReadReference toAdd)
        {
            // Both maps are flattened into one. An ID present in both throws in ToDictionary, even
            // when both entries are the same instance. Messages and LegacyReinforcement are not
            // carried over to the result.
            return new ReadReference(new[] { mObjects, toAdd.mObjects }.Enumerate().SelectMany((dict) => dict)
                .ToDictionary((p) => p.Key, (p) => p.Value));
        }

        #region IReadReference

        public void SetError(string errorMsg)
        {
            mErrorMessages.Add(errorMsg);
        }

        public string FirstError
        {
            // Returns null when no error has been recorded.
            get { return mErrorMessages.Count > 0 ? mErrorMessages[0] : null; }
        }

        public void SetWarning(string msg)
        {
            mWarningMessages.Add(msg);
        }

        public string FirstWarning
        {
            get { return mWarningMessages.Count > 0 ? mWarningMessages[0] : null; }
        }

        #endregion


    }
}
