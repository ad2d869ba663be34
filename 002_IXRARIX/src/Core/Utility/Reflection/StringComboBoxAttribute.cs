using System;

namespace IXRARIX.Core.Utility.Reflection
{
    /// <summary>
    /// Marks a string property that is chosen from a list of strings in the inspector.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class StringComboBoxAttribute : Attribute
    {
    }
}
