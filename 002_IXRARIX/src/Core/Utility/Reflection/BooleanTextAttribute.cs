using System;

namespace IXRARIX.Core.Utility.Reflection
{
    /// <summary>
    /// The words shown for a bool property instead of True and False.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class BooleanTextAttribute : Attribute
    {
        public BooleanTextAttribute(string trueText, string falseText)
        {
            TrueText = trueText;
            FalseText = falseText;
        }

        public string TrueText { get; }
        public string FalseText { get; }
    }
}
