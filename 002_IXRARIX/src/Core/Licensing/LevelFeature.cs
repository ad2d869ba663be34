/*
 * Marks a feature supported when the product level is at least RequiredLevel, whatever the license
 * type.
 */
using System.Runtime.CompilerServices;

namespace IXRARIX.Core.Licensing
{
    public class LevelFeature : Feature
    {
        public ProductLevel RequiredLevel { [MethodImpl(MethodImplOptions.NoInlining)] get; }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public override bool IsSupported(ProductLevel level, LicenseType type) => level >= RequiredLevel;
    }
}
