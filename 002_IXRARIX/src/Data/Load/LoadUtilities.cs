/*
 * Maps load sources and combination types to display text and sorts load sources into kinds. The
 * short names add X and Y for the two directions of wind and seismic, unlike the W and E of the
 * building code file, where BuildingCode maps each symbol to both directions at once.
 */
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Load
{
    /// <summary>
    /// Names and kinds of load sources and combination types.
    /// </summary>
    public static class LoadUtilities
    {
        /// <summary>
        /// Names the highest source; with the contiguity rule of LoadSource, Dead_Loads through
        /// this value covers every source, so it must move when a source is added.
        /// </summary>
        public const LoadSource LastLoadSource = LoadSource.Seismic_Y_Loads;

        /// <summary>
        /// The ASCE 7 symbol, used to name the default service cases ("D", "L", "Lr" ...).
        /// </summary>
        public static string LoadSourceNameShort(LoadSource source)
        {
            switch (source)
            {
                case LoadSource.Dead_Loads: return "D";
                case LoadSource.Live_Loads: return "L";
                case LoadSource.Roof_Live_Loads: return "Lr";
                case LoadSource.Snow_Loads: return "S";
                case LoadSource.Rain_Loads: return "R";
                case LoadSource.Wind_X_Loads: return "Wx";
                case LoadSource.Wind_Y_Loads: return "Wy";
                case LoadSource.Seismic_X_Loads: return "Ex";
                case LoadSource.Seismic_Y_Loads: return "Ey";
                // Any value outside the nine named ones throws, as does (LoadSource)9.
                default: throw new IXRARIXException("Added a new LoadSource?");
            }
        }

        public static string LoadSourceNameLong(LoadSource source)
        {
            switch (source)
            {
                case LoadSource.Dead_Loads: return "Dead";
                case LoadSource.Live_Loads: return "Live";
                case LoadSource.Roof_Live_Loads: return "Roof Live";
                case LoadSource.Snow_Loads: return "Snow";
                case LoadSource.Rain_Loads: return "Rain";
                case LoadSource.Wind_X_Loads: return "Wind X";
                case LoadSource.Wind_Y_Loads: return "Wind Y";
                case LoadSource.Seismic_X_Loads: return "Seismic X";
                case LoadSource.Seismic_Y_Loads: return "Seismic Y";
                default: throw new IXRARIXException("Added a new LoadSource?");
            }
        }

        /// <summary>
        /// Wind and seismic act along one axis and may reverse, so the codes combine each such case
        /// on its own and with both signs.
        /// </summary>
        public static bool IsDirectionalSource(LoadSource source)
        {
            // Rests on the numeric order: any value from 5 to 8 counts as directional.
            // BuildingCode.Options uses this to put each case in alone with both signs.
            return source >= LoadSource.Wind_X_Loads && source <= LoadSource.Seismic_Y_Loads;
        }

        public static bool IsSeismicSource(LoadSource source)
        {
            return source == LoadSource.Seismic_X_Loads || source == LoadSource.Seismic_Y_Loads;
        }

        /// <summary>
        /// Gives the display text for each of the five combination types; any other value throws.
        /// </summary>
        public static string CombinationTypeName(CombinationType type)
        {
            switch (type)
            {
                case CombinationType.Strength: return "Strength";
                case CombinationType.Allowable: return "Allowable";
                case CombinationType.NoDesign: return "No Design";
                case CombinationType.Deflections: return "Deflections";
                case CombinationType.AllowableAndDeflections: return "Allowable and Deflections";
                default: throw new IXRARIXException("Added a new CombinationType?");
            }
        }
    }
}
