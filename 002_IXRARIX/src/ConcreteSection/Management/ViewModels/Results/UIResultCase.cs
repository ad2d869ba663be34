/*
 * Summarizes one solved load case for the property grid. It shows the applied P, Mx and My, the
 * cracked-section neutral axis, stiffness and curvature, nested concrete and reinforcement result
 * objects, and the convergence errors. The scalar values are read from the wrapped ResultCase on
 * each get, while the two nested objects are built once in the constructor. Overrides give the
 * three error rows delta labels and a shared description, and keep the Convergence category
 * collapsed at first.
 */
using System.ComponentModel;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core.Engineering.Results;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility.Reflection;

namespace IXRARIX.ConcreteSection.Management.ViewModels.Results
{
    [DisplayName( "Case Summary" )]
    public class UIResultCase : UIBaseResult
    {
        // ~ Private Fields (Pass-through) ------------------------------------

        private readonly ResultCase mCase;

        private readonly UIConcreteResult mConcreteResult;

        private readonly UIReinforcementResult mReinforcementResult;

        // ~ Constructors -----------------------------------------------------

        public UIResultCase( ResultCase result )
        {
            mCase = result;
            // The concrete row is built from the case's stress and strain extremes, passed
            // straight through as ranges.
            mConcreteResult = new UIConcreteResult( WrappedCase.Extremes.ConcreteStress, WrappedCase.Extremes.ConcreteStrain );
            // Every reinforcement result is first wrapped on its own, then the list is enveloped
            // into one object with its Name row hidden. With one item, the object still carries
            // that item's name internally; with none, every field comes from EnvelopeOrEmpty and
            // the name is "envelope".
            mReinforcementResult = new UIReinforcementResult(WrappedCase.ReinforcementResults.Select(r => new UIReinforcementResult(r)).ToList(), true);
        }

        // ~ Properties (Public) ----------------------------------------------

        [ Browsable( false ) ]
        public ResultCase WrappedCase
        {
            get
            {
                return mCase;
            }
        }

        /// <summary>
        /// The description fixes the sign convention: positive P is compression, so an axial
        /// tension of 100 appears as -100.
        /// </summary>
        [ Description( "The applied axial load (+ for compression)." ), Category( "Applied Loads" ), DisplayName( "Axial P" ), Units( ETUnit.FORCE_UNIT ) ]
        public double P
        {
            get
            {
                return WrappedCase.Demand.P;
            }
        }

        [ Category( "Applied Loads" ), DisplayName( "Moment-X" ), Description( "The applied bending moment about the X axis" ), Units( ETUnit.MOMENT_UNIT ) ]
        public double Mx
        {
            get
            {
                return WrappedCase.Demand.MX;
            }
        }

        [ Description( "The applied bending moment about the Y axis" ), Units( ETUnit.MOMENT_UNIT ), Category( "Applied Loads" ), DisplayName( "Moment-Y" ) ]
        public double My
        {
            get
            {
                return WrappedCase.Demand.MY;
            }
        }

        /// <summary>
        /// D and the properties after it read WrappedCase.ConcreteResult, so they reflect whatever
        /// that object holds at display time.
        /// </summary>
        [ Description( "The offset of the neutral axis from the shape center of gravity." ), DisplayName( "Neutral Axis Offset" ), Units( ETUnit.LENGTH_SMALL_UNIT ), Category( "Cracked Section" ) ]
        public double D
        {
            get
            {
                return WrappedCase.ConcreteResult.D;
            }
        }

        [ Units( ETUnit.ANGLE_UNIT ), Description( "Angle of neutral axis with respect to x axis" ), Category( "Cracked Section" ), DisplayName( "Neutral Axis Angle" ) ]
        public double Alpha
        {
            get
            {
                return WrappedCase.ConcreteResult.Alpha;
            }
        }

        [ Description( "The stiffness of the section at the current state of stress and strain,\r\ni.e. the derivative of the moment with respect to the curvature." ), Units( ETUnit.BENDING_STIFFNESS_UNIT ), Category( "Cracked Section" ), DisplayName( "Tangent Stiffness" ) ]
        public double TangentK
        {
            get
            {
                return WrappedCase.ConcreteResult.TangentK;
            }
        }

        [ Category( "Cracked Section" ), DisplayName( "Curvature" ), Description( "The curvature of the section under the applied loads." ), Units( ETUnit.CURVATURE_UNIT ) ]
        public double Curvature
        {
            get
            {
                return WrappedCase.ConcreteResult.Curvature;
            }
        }

        [ Category( "Concrete" ) ]
        public UIConcreteResult ConcreteResult
        {
            get
            {
                return mConcreteResult;
            }
        }

        [ Category( "Reinforcement" ) ]
        public UIReinforcementResult ReinforcementResult
        {
            get
            {
                return mReinforcementResult;
            }
        }

        /// <summary>
        /// The grid label and description for ErrorP, ErrorMX and ErrorMy come from the DisplayName
        /// and Description overrides below, not from attributes.
        /// </summary>
        [ Category( "Convergence" ), Units( ETUnit.FORCE_UNIT ) ]
        public double ErrorP
        {
            get
            {
                return WrappedCase.ConcreteResult.ErrorP;
            }
        }

        [ Category( "Convergence" ), Units( ETUnit.MOMENT_UNIT ) ]
        public double ErrorMX
        {
            get
            {
                return WrappedCase.ConcreteResult.ErrorMx;
            }
        }

        [ Category( "Convergence" ), Units( ETUnit.MOMENT_UNIT ) ]
        public double ErrorMy
        {
            get
            {
                return WrappedCase.ConcreteResult.ErrorMy;
            }
        }

        // ~ Methods (Public, override) ---------------------------------------
        public override string DisplayName( string propertyName )
        {
            // The names must match exactly, including the mixed "ErrorMX" and "ErrorMy" spelling.
            // If a property is renamed, its row silently falls back to the base label.
            if ( propertyName == "ErrorP" )
             return "ΔP";
            if (propertyName == "ErrorMX")
             return "ΔMX";
            if (propertyName == "ErrorMy")
            return "ΔMY";
            return base.DisplayName( propertyName );
        }

        public override string Description( string propertyName )
        {
            // One shared text explains all three error rows as residuals between the applied load
            // and the integrated stress field.
            if ( propertyName == "ErrorP" || propertyName == "ErrorMX" || propertyName == "ErrorMy" )
            return "Difference between the applied load and the internal result obtained by \r\nintegrating the stress field corresponding to the solved strain distribution.";
            
            return base.Description( propertyName );
        }

        public override bool CategoryStartsExpanded( string categoryName )
        {
            // A category starts expanded only if it is not Convergence and the base also expands
            // it, so Convergence always starts collapsed.
            return categoryName != "Convergence" 
                    && base.CategoryStartsExpanded( categoryName );
        }
    }
}
