/*
 * Tests a graphical filter in four ways: as the schema sees it, as the filter item given to the
 * CAD layer, when copied into another filter, and in its wildcard matching. Two minimal subclasses
 * override copying to return the target untouched, so only the base copy logic runs. One of them
 * also fixes its name.
 */
using Bentley.RalmeNo.CadSystem;
using Bentley.RalmeNo.GraphicalFiltersModel;
using Bentley.RalmeNo.GraphicalFiltersModel.EC;
using Xunit;

namespace GraphicalFiltersModel.Tests
{
    // A graphical filter handed to the CAD layer as its filter item, and copied into another filter.
    public class FilterTests
    {
        private sealed class PlainFilter : Filter
        {
            /// <summary>
            /// Adds nothing to the target, so Copy shows only what the base class carries over.
            /// </summary>
            protected override Filter OnCopy(Filter targetFilter) { return targetFilter; }
            public override Filter CreateUICopy() { return Copy(new PlainFilter()); }
        }

        // A filter whose name set has named it "Kerbs".
        private sealed class KerbsFilter : Filter
        {
            /// <summary>
            /// A fixed name, which the schema's FilterName property reads.
            /// </summary>
            protected override string GetName() { return "Kerbs"; }
            protected override Filter OnCopy(Filter targetFilter) { return targetFilter; }
            public override Filter CreateUICopy() { return Copy(new KerbsFilter()); }
        }

        [Fact]
        public void SchemaFilterNameReadsTheNameAndAWriteAsksForTheRename()
        {
            var filter = new KerbsFilter();
            string renamedTo = null;
            // Records the name asked for; the filter's own name stays Kerbs because GetName is
            // fixed.
            filter.OnRename += (source, e) => renamedTo = e.NewName;
            var instance = ECFilterBinder.Class.CreateInstance(filter);

            Assert.Equal("Kerbs", instance["FilterName"].StringValue);
            // Writing the property raises OnRename carrying Barriers.
            instance["FilterName"].StringValue = "Barriers";
            Assert.Equal("Barriers", renamedTo);
        }

        [Fact]
        public void FilterItemCarriesOnlyTheAppliedCriteria()
        {
            // Types are applied and levels are not, so the item has the types but null Levels,
            // even though LevelFilter holds Road.
            var filter = new PlainFilter { ApplyTypes = true, ApplyLevels = false };
            filter.ElementTypeFilter.Add(ElementType.ClosedPath);
            filter.LevelFilter.Add("Road");

            GraphicalFilterItem item = filter.GetFilterItem();

            // The item carries the filter itself as UserData.
            Assert.Same(filter, item.UserData);
            Assert.Equal(new[] { ElementType.ClosedPath }, item.ElementTypes);
            Assert.Null(item.Levels);
        }

        [Fact]
        public void CopyAppendsTheListsAndFlagsToTheTarget()
        {
            var source = new PlainFilter { ApplyColors = true, CanBeRenamed = false };
            source.ColorFilter.Add(3u);
            source.TemplateFilter.Add("Linear\\Road");
            var target = new PlainFilter();
            target.ColorFilter.Add(7u);

            // Copy appends: the target keeps its 7 ahead of the source's 3 and takes the source's
            // flags.
            source.Copy(target);

            Assert.True(target.ApplyColors);
            Assert.False(target.CanBeRenamed);
            Assert.Equal(new uint[] { 7, 3 }, target.ColorFilter);
            Assert.Equal(new[] { "Linear\\Road" }, target.TemplateFilter);
        }

        [Fact]
        public void WildcardStarsMatchAnyRunIncludingNone()
        {
            // Each star matches any run of characters, including none: axxbyc fits a*b*c, a
            // trailing star matches nothing after abc, and axxbyd fails on its last character.
            Assert.True(Filter.Match("axxbyc", "a*b*c"));
            Assert.True(Filter.Match("abc", "abc*"));
            Assert.False(Filter.Match("axxbyd", "a*b*c"));
        }
    }
}
