/*
 * Wraps a Reinforcement for a property grid, reporting values from the wrapped object and holding
 * user edits as pending templates instead of changing it. A Name or Rotation edit stores a
 * modified copy, a Source edit stores a cloned shape, and a location edit held by UILocation
 * becomes a copy when Template is read. Callers read Template and SectionTemplate to apply edits
 * and call ClearTemplates afterwards, while the Update methods swap in the wrapped object or its
 * section.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Management.ViewModels.View;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using IXRARIX.Data.Shapes;

namespace IXRARIX.ConcreteSection.Management.ViewModels.Model {

    [DisplayName("Reinforcement")]
    public class UIReinforcement : UIObject {
        /// <summary>
        /// The reinforcement every getter reports from; the property setters never change it.
        /// </summary>
        private Reinforcement mOriginal;
        /// <summary>
        /// Pending edited copy of mOriginal, or null when no edit is waiting.
        /// </summary>
        private Reinforcement mTemplate;
        private UILocation mUILocation;
        /// <summary>
        /// Pending replacement shape chosen through Source, or null.
        /// </summary>
        private ISection mSectionTemplate;

        public UIReinforcement(Reinforcement p) {
            mOriginal = p;
            mTemplate = null;
            mUILocation = new UILocation(p, "Location");
            mSectionTemplate = null;
        }

        [Category("General")]
        public string Name {
            get { return mOriginal.Name; }
            // The old template is dropped first and a new copy of mOriginal is made only on a real
            // change, so typing the original name back clears the edit; any earlier Rotation edit
            // is dropped as well.
            set {
                mTemplate = null;
                if (value != Name) {
                    mTemplate = new Reinforcement(mOriginal);
                    mTemplate.Name = value;
                }
            }
        }

        public UILocation Location {
            get { return mUILocation; }
        }

        [Category("Shape")]
        [Description("Selects the shape to use for the reinforcement.")]
        [StringComboBox]
        [DisplayName("Source")]
        public string Source {
            get {
                var source = mOriginal.Section.Source;
                // CustomBlob shapes show their own section name, so the values mix source names
                // and section names, which the setter tells apart.
                if (source == ShapeSource.CustomBlob)
                    return mOriginal.Section.SectionName;
                return source.Name();
            }
            set {
                mTemplate = null;
                mSectionTemplate = null;

                if (Source != value) {
                    // Reinforcement shapes should be default shapes (except for CustomBlob)
                    var shapeSource = ShapeSourceExtensions.Parse(value);
                    // Parse gives null for a name that is not a shape source, such as a section
                    // name from the recent shapes; that name is matched against the first model
                    // reinforcement with the same section name.
                    if (shapeSource != null)
                        mSectionTemplate = ReinforcementSection.CreateDefault(shapeSource.Value).CloneOfBaseShape();
                    else {
                        var sec = CS.Controller.Project.Model.Reinforcement
                            .FirstOrDefault(r => r.Section.SectionName == value);
                        Debugging.CheckCondition(sec != null);
                        if (sec != null)
                            mSectionTemplate = sec.Section.CloneOfBaseShape();
                    };
                }
            }
        }

        [Category("Shape")]
        [Description("Parametric shapes are standard shapes that allow you to define the dimensions.")]
        [DialogControl]
        [DisplayName(@"Parametric Shape")]
        public string ParametricShape {
            get { return mOriginal.Section.SectionName; }
        }

        [Category("Shape")]
        [Description("Selects the database shape to use. You may select rebar or any shape to embed.")]
        [DialogControl]
        [DisplayName(@"Type")]
        public string DatabaseShape {
            get {
                return mOriginal.Section.SectionName;
            }
        }
        
        [Units(Core.Units.ETUnit.ANGLE_UNIT)]
        [Category("Shape")]
        [Description("Rotates the shape's boundary relative to the X axis. Counter-clockwise angles are positive.")]
        public double Rotation {
            get { return mOriginal.Rotation; }
            set {
                mTemplate = null;
                // Compared with DoubleUtility.Equals, and as with Name a change builds a fresh
                // copy of mOriginal, so only the latest Name or Rotation edit is kept.
                if (!DoubleUtility.Equals(Rotation, value)) {
                    mTemplate = new Reinforcement(mOriginal);
                    mTemplate.Rotation = value;
                }
            }
        }

        [DialogControl]
        [Category("Material")]
        [DisplayName(@"Steel")]
        [Description("The material used for the reinforcement.")]
        public string Steel {
            get { return mOriginal.Steel.ShortName; }
        }

        [Browsable(false)]
        public Reinforcement WrappedReinforcement {
            get { return mOriginal; }
        }

        [Browsable(false)]
        public Reinforcement Template {
            get {
                if (mTemplate == null) {
                    // A location edit becomes a template only when no Name or Rotation edit
                    // exists; otherwise the existing template is returned without the new X and Y.
                    if (mUILocation.Template != null) {
                        mTemplate = new Reinforcement(mOriginal);
                        mTemplate.X = mUILocation.Template.X;
                        mTemplate.Y = mUILocation.Template.Y;
                    }
                }

                return mTemplate;
            }
        }

        [Browsable(false)]
        public ISection SectionTemplate {
            get { return mSectionTemplate; }
        }

        public override IReadOnlyList<string> StringDropDownOptions(string propertyName) {
            if (propertyName == "Source") {
                var res = new List<string>();

                // Predefined default shapes, show Database Shape first
                res.Add(ShapeSource.DatabaseShape.Name());
                res.Add(ShapeSource.StandardParametric.Name());

                // MRU shapes (up to 5)
                var existingMRUShapes = CS.Controller.Project.Model.Reinforcement
                    .Where(r => r.Section.Source != ShapeSource.RigidLink && r.Section.Source != ShapeSource.CustomBlob)
                    .Reverse()
                    .Take(5)
                    .Select(r => r.Section);

                // Names already listed are skipped, so five shapes sharing two names add only two
                // entries.
                foreach (var shape in existingMRUShapes) {
                    if (!res.Contains(shape.SectionName))
                        res.Add(shape.SectionName);
                }

                return res;
            }

            return base.StringDropDownOptions(propertyName);
        }

        public override bool Visible(string propertyName, string categoryName) {
            switch (propertyName) {
                case "ParametricShape":
                    return mOriginal.Section.Source == ShapeSource.StandardParametric;
                case "DatabaseShape":
                    return mOriginal.Section.Source == ShapeSource.DatabaseShape;
                case "Rotation":
                    // Rotation is hidden for circular base shapes, which look the same at any
                    // angle.
                    return !(mOriginal.Section.BaseShape is ICircle);
                default:
                    return base.Visible(propertyName, categoryName);
            }
        }

        #region Undo/Redo
        /// <summary>
        /// None of the Update methods clears pending templates; ClearTemplates does that
        /// separately.
        /// </summary>
        public void Update(Reinforcement m) {
            mOriginal = m;
        }

        public void Update(ReinforcementSection section) {
            mOriginal.Section = section;
        }

        public void Update(ISection section) {
            mOriginal.Section = new ReinforcementSection(section);
        }
        #endregion
        
        /// <summary>
        /// Also clears the location's template, so Template returns null until a new edit is made.
        /// </summary>
        public void ClearTemplates() {
            mTemplate = null;
            mSectionTemplate = null;
            mUILocation.Template = null;
        }
    }
}
