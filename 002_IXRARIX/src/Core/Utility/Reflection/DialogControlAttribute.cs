using System;

namespace IXRARIX.Core.Utility.Reflection
{
    /// <summary>
    /// Marks a property that is edited in a dialog opened from the inspector rather than typed in place.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class DialogControlAttribute : Attribute
    {
    }
}
