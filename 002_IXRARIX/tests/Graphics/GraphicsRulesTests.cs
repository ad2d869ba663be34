using IXRARIX.ConcreteSection.Filters;
using IXRARIX.UI.Controls;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Graphics
{
    /// <summary>
    /// The scale a result layer gives its colour contour bar from the extremes of the results, and
    /// the name filter the model layers show areas and bars by.
    /// </summary>
    public class GraphicsRulesTests
    {
        [Fact]
        public void ConcreteStressBarSplitsAtZeroAndKeepsTheTensionShare()
        {
            // Concrete stress from -4 (compression) to 1 in five bands, with the 0.05 minimum
            // tension share ResultLayers passes for stresses: the colours split at zero (0.8).
            var range = new ContourRange(-4, 1, 5, 0.05);
            Assert.Equal(new[] { 0, 0.8, 0.8, 1 }, range.StopOffsets);
            Assert.Equal(new double[] { -4, -3, -2, -1, 0, 1 }, range.BandEdges);
            Assert.Equal(0.5, range.Normalize(-1.5), 12);
            Assert.Equal(0.9, range.ColorOffset(0.85), 12);

            // A tension of 0.01 on a range to -99 still gets 5% of the bar above zero.
            var small = new ContourRange(-99, 0.01, 0, 0.05);
            Assert.Equal(0.95, small.StopOffsets[1], 12);

            // Without a tension share the four colours stand evenly; a range of no width leaves
            // the values as they are.
            var flat = new ContourRange(3, 3, 0, null);
            Assert.Equal(1.0 / 3, flat.StopOffsets[1], 12);
            Assert.Equal(7, flat.Normalize(7));
        }

        [Fact]
        public void NameFilterShowsPrefixesHidesBangListsAndTakesExpressions()
        {
            var filter = new NameFilter();
            Assert.True(filter.IsMatch("Bar 1"));

            filter.SetFilter("a, B");
            Assert.True(filter.IsMatch("Area 2"));
            Assert.True(filter.IsMatch("bar 1"));
            Assert.False(filter.IsMatch("Column"));

            filter.SetFilter("!C, D");
            Assert.False(filter.IsMatch("Core"));
            Assert.True(filter.IsMatch("Area"));

            filter.SetFilter("@^R\\d+$");
            Assert.True(filter.IsMatch("r12"));
            Assert.False(filter.IsMatch("R1a"));

            // An expression that does not parse hides nothing.
            filter.SetFilter("@(");
            Assert.True(filter.IsMatch("anything"));
        }
    }
}
