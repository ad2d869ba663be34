/*
 * Lets a user pick a point either from a supplied list of named points or by typing coordinates,
 * and exposes the choice as editable properties. TypeOfPoint switches between the two modes, and
 * the point returned by Point holds the result. Entering Node mode, or picking a node by name,
 * copies that node's X and Y into the point. The overrides answer per-property queries by name:
 * they supply the mode labels and the node names, hide the node chooser and lock X and Y unless a
 * point is being specified, and prefix each label with the point name.
 */
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;
using IXRARIX.Data;
using IXRARIX.Data.TwoD;
using IXRARIX.Data.TwoD.Connector;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class PointSelection : UIObject
    {
        /// <summary>
        /// The object starts in specified-point mode, so X and Y are editable and the node chooser
        /// is hidden until the type changes.
        /// </summary>
        PointType mPointType = PointType.SpecifiedPoint;
        NamedPoint mNode;
        Point3D mPoint;
        readonly string mCategory;
        readonly string mPointName;
        readonly IReadOnlyList<NamedPoint> mAvailableNodes;
        /// <summary>
        /// Maps the labels shown for TypeOfPoint to enum values, and is shared by all instances.
        /// </summary>
        static readonly Dictionary<string, Enum> mPointTypeMap = new Dictionary<string, Enum>()
        {
            { "Model Object", PointType.Node },
            { "Specify Point", PointType.SpecifiedPoint },
        };

        public PointSelection(string category, string pointName, IReadOnlyList<NamedPoint> availableNodes)
        {
            mAvailableNodes = availableNodes;
            // The first available node is preselected, or null for an empty list. The point keeps
            // its Point3D default until the type switches to Node or a node is picked.
            mNode = mAvailableNodes.FirstOrDefault();
            mPoint = new Point3D();

            Debugging.AssertObject(category, "Category passed to PointSelection");
            mCategory = category;
            mPointName = pointName;
        }

        [Browsable(false)]
        public Point3D Point => mPoint;

        [Category("Model Objects")]
        [DisplayName("Point Type")]
        [Description("Choose whether to specify a model object location or a custom point.")]
        public PointType TypeOfPoint
        {
            get => mPointType;
            set
            {
                if (mPointType != value)
                {
                    mPointType = value;

                    // Switching to Node copies the current node's X and Y. Switching back to
                    // SpecifiedPoint keeps those coordinates, so editing starts from the last node
                    // location. Z is never set here.
                    if (mPointType == PointType.Node && mNode != null)
                    {
                        mPoint.X = mNode.X;
                        mPoint.Y = mNode.Y;
                    }
                }
            }
        }

        [Category("Model Objects")]
        [DisplayName("Model Location")]
        [Core.Utility.Reflection.StringComboBox]
        [Description("The model object location corresponding to the point you are interested in.")]
        public string Node
        {
            // Outside Node mode the getter reports "Custom Point" even though mNode is kept, and
            // the setter compares against this text.
            get => (mPointType == PointType.Node && mNode != null) ? mNode.Name : "Custom Point";
            set
            {
                if (Node != value)
                {
                    // Names are matched exactly, and with duplicate names the first match wins. An
                    // unknown name is ignored, leaving the node and coordinates as they were. The
                    // setter does not check the mode, so picking a name also overwrites X and Y in
                    // SpecifiedPoint mode.
                    var node = mAvailableNodes.FirstOrDefault(n => n.Name == value);
                    if (node != null)
                    {
                        mNode = node;
                        mPoint.X = mNode.X;
                        mPoint.Y = mNode.Y;
                    }
                }
            }
        }

        [Category("Model Objects")]
        [DisplayName("X")]
        [Core.Utility.Reflection.Units(Core.Units.ETUnit.LENGTH_SMALL_UNIT)]
        [Description("The global X coordinate of the point.")]
        public double X
        {
            get => mPoint.X;
            set
            {
                if (mPoint.X != value)
                {
                    mPoint.X = value;
                }
            }
        }

        [Category("Model Objects")]
        [DisplayName("Y")]
        [Core.Utility.Reflection.Units(Core.Units.ETUnit.LENGTH_SMALL_UNIT)]
        [Description("The global Y coordinate of the point.")]
        public double Y
        {
            get => mPoint.Y;
            set
            {
                if (mPoint.Y != value)
                {
                    mPoint.Y = value;
                }
            }
        }

        public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
        {
            if (propertyName == "TypeOfPoint")
            {
                return mPointTypeMap;
            }

            return base.EnumConverter(propertyName);
        }

        public override IReadOnlyList<string> StringDropDownOptions(string propertyName)
        {
            if (propertyName == "Node")
            {
                // Builds a new list of names on each call, in the order of the supplied nodes.
                return mAvailableNodes.Select(n => n.Name).ToList();
            }
            return base.StringDropDownOptions(propertyName);
        }

        public override bool Visible(string propertyName, string categoryName)
        {
            if (propertyName == "Node")
            {
                return mPointType == PointType.Node;
            }

            return base.Visible(propertyName, categoryName);
        }

        public override bool IsPropertyReadOnly(string propertyName)
        {
            if (propertyName == "X" || propertyName == "Y")
            {
                // X and Y are read-only whenever the point follows a node.
                return mPointType != PointType.SpecifiedPoint;
            }
            return base.IsPropertyReadOnly(propertyName);
        }

        public override string Category(string propertyName)
        {
            // Returns the category given to the constructor for any property name.
            return (mCategory);
        }

        public override string DisplayName(string propertyName)
        {
            switch (propertyName)
            {
                case "TypeOfPoint":
                    // Example: with the point name "Start", TypeOfPoint is labelled "Start Type"
                    // and X is labelled "Start X".
                    return mPointName + " Type";

                case "Node":
                    return mPointName + " Node";

                case "X":
                    return mPointName + " X";

                case "Y":
                    return mPointName + " Y";
            }

            return base.DisplayName(propertyName);
        }
    }
}
