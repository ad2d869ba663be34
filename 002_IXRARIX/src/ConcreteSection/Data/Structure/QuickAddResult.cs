/*
 * Abstract result whose subclasses report an error message through Error.
 */
using IXRARIX.Data;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public abstract class QuickAddResult
    {
        public abstract string Error
        {
            get;
        }
    }
}
