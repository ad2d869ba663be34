using System;

namespace IXRARIX.Data.Shapes
{
    /// <summary>
    /// The short symbol of a property, e.g. "tw" for a web thickness.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class AbbreviationAttribute : Attribute
    {
        public AbbreviationAttribute(string abbreviation)
        {
            Abbreviation = abbreviation;
        }

        public string Abbreviation { get; }
    }
}
