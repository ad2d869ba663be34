/*
 * Presents a Load in a property grid as an axial force and two moments at the section centroid.
 * Getters read straight from the wrapped load. Every setter leaves that load untouched and instead
 * builds an edited copy in Template, so a pending change can be read elsewhere before the wrapped
 * load is replaced through WrappedLoad or Update.
 */
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.Core.Geometry;
using Reflection = IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Data;

using System.ComponentModel;



namespace IXRARIX.ConcreteSection.Management.ViewModels.Loads

{
    [DisplayName("Centroidal Load")]
    public class UIPointLoad : UIObject
    {
        /// <summary>
        /// The load being displayed; setters here never write to it, they only read it as the
        /// source for a copy.
        /// </summary>
        Load mWrappedLoad;
        /// <summary>
        /// Pending edited copy of the wrapped load, or null when no edit is waiting.
        /// </summary>
        Load mTemplate;

        public UIPointLoad(Load load)
        {
            Debugging.AssertObject(load, "load sent to UIColumnLoad");
            mWrappedLoad = load;
            mTemplate = null;
        }

        #region Hidden
        [Browsable(false)]
        public Load WrappedLoad
        {
            get
            {
                return mWrappedLoad;
            }
            set
            {
                Debugging.AssertObject(value, "null passed to ColumnLoad.WrappedLoad.Set");
                mWrappedLoad = value;
                // A template copied from the previous load would no longer match, so it is dropped
                // whenever the wrapped load is replaced this way.
                mTemplate = null;
            }
        }

        #endregion

        #region basic properties
        [Category("Load")]
        [DisplayName("Vertical Force Z")]
        [Reflection.Units(ETUnit.FORCE_UNIT, ETUnitRange.ANY_VALUE)]
        [Description("Axial load applied at the column centroid (compression is positive).")]
        public double Axial
        {
            get
            {
                return mWrappedLoad.Axial;
            }
            set
            {
                // The copy always starts from the wrapped load, not from an existing template, so
                // setting Axial and then MomentX leaves a template holding only the new MomentX
                // and the wrapped load's Axial.
                mTemplate = new Load(mWrappedLoad);
                mTemplate.Axial = value;
            }
        }


        [Category("Load")]
        [DisplayName("Moment X")]
        [Reflection.Units(ETUnit.MOMENT_UNIT, ETUnitRange.ANY_VALUE)]
        [Description("Moment about the global X axis for this load (cartesian sign convention).")]
        public double MomentX
        {
            get
            {
                return mWrappedLoad.Mx;
            }
            set
            {
                mTemplate = new Load(mWrappedLoad);
                mTemplate.Mx = value;
            }
        }

        [Category("Load")]
        [DisplayName("Moment Y")]
        [Reflection.Units(ETUnit.MOMENT_UNIT, ETUnitRange.ANY_VALUE)]
        [Description("Moment about the global Y axis for this load (cartesian sign convention).")]
        public double MomentY
        {
            get
            {
                return mWrappedLoad.My;
            }
            set
            {
                mTemplate = new Load(mWrappedLoad);
                mTemplate.My = value;
            }
        }
        #endregion

        #region Hidden
        [Browsable(false)]
        public Load Template
        {
            get
            {
                return mTemplate;
            }
            set
            {
                mTemplate = value;
            }
        }


        /// <summary>
        /// Unlike the WrappedLoad setter, this swaps the load without clearing any pending
        /// template.
        /// </summary>
        public void Update(Load m)
        {
            mWrappedLoad = m;
        }

        #endregion

        public override bool Visible(string propertyName, string categoryName)
        {
            return base.Visible(propertyName, categoryName);
        }

    }
}
