/*
 * Tests of value types and containers in the objects library: a ratio that is either a fraction or
 * a decimal, the entry schema built once and registered for lookup, chunked list and dictionary
 * collections holding thousands of items, and the assignment rule of a boolean entry.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Xunit;

namespace Bentley.RalmeNo.Objects.Tests
{
    public class RatioTests
    {
        [Fact]
        public void FractionAndDecimalFollowTheSetParts()
        {
            var ratio = new Ratio();
            // With only a denominator set, the ratio stays decimal. A non-zero numerator makes it
            // a fraction, so 3/4 reads as 0.75. Setting the numerator back to 0 makes it decimal
            // again.
            ratio.Denominator = 4;
            Assert.Equal(RatioType.Decimal, ratio.RatioType);
            ratio.Numerator = 3;
            Assert.Equal(RatioType.Ratio, ratio.RatioType);
            Assert.Equal(0.75, ratio.DecimalRatio);
            ratio.Numerator = 0;
            Assert.Equal(RatioType.Decimal, ratio.RatioType);
            ratio.DecimalRatio = 0.5;
            Assert.Equal(0.5, ratio.DecimalRatio);
            Assert.Equal(3 / 4.0, new Ratio(3, 4).DecimalRatio);
        }

        [Fact]
        public void FractionIsNotEqualToItsDecimal()
        {
            // Equality compares the kind as well as the value, so 1/2 and 0.5 are not equal.
            Assert.NotEqual(new Ratio(1, 2), new Ratio(0.5));
            Assert.Equal(new Ratio(1, 2), new Ratio(1, 2));
        }
    }

    public class EntrySchemaTests
    {
        [Fact]
        public void SchemaIsBuiltOnceAndLocatedByNameAndVersion()
        {
            IECSchema schema = EntrySchema.Schema;
            Assert.Same(schema, EntrySchema.Schema);
            // The schema is registered under its name and version 4.0, so an exact-match lookup
            // for 4.1 finds nothing.
            Assert.Same(schema, Bentley.ECObjects.ECObjects.LocateSchema("Bentley_Civil_Entries", 4, 0, SchemaMatchType.Exact, null, null));
            Assert.Null(Bentley.ECObjects.ECObjects.LocateSchema("Bentley_Civil_Entries", 4, 1, SchemaMatchType.Exact, null, null));
            ECClass ratio = (ECClass)schema["Ratio"];
            // The array comparison checks that the properties are listed in declaration order.
            Assert.Equal(new[] { "RatioType", "Numerator", "Denominator", "DecimalRatio" }, ratio.Select(p => p.Name).ToArray());
            Assert.Equal("cifRatioStruct", ratio.CustomStructSerializerName);
            Assert.True(((ECClass)schema["OptionEntryHandle"]).IsStruct);
        }
    }

    public class ChunkyCollectionTests
    {
        [Fact]
        public void LargeCollectionKeepsOrderThroughInsertsAndRemovals()
        {
            var collection = new ChunkyCollection<int>();
            for (int i = 0; i < 10000; i++)
                collection.Add(i);
            // After adding 0 to 9999, inserting -1 at 5000 and removing item 0 leaves 10000 items.
            // The -1 is now at index 4999, and the value 5000 is back at index 5000.
            collection.Insert(5000, -1);
            collection.RemoveAt(0);
            Assert.Equal(10000, collection.Count);
            Assert.Equal(-1, collection[4999]);
            Assert.Equal(5000, collection[5000]);
            Assert.Equal(9999, collection[9999]);
            Assert.True(collection.Remove(-1));
            // Removing -1 by value leaves 1 to 9999 in order.
            Assert.Equal(Enumerable.Range(1, 9999), collection);
        }

        [Fact]
        public void DictionaryHoldsPairsByKeyAndValue()
        {
            var dictionary = new ChunkyDictionary<string, int>();
            for (int i = 0; i < 2000; i++)
                dictionary.Add("k" + i, i);
            ICollection<KeyValuePair<string, int>> pairs = dictionary;
            // The pair lookup checks the value as well as the key, so ("k7", 8) is not found.
            Assert.Contains(new KeyValuePair<string, int>("k7", 7), pairs);
            Assert.DoesNotContain(new KeyValuePair<string, int>("k7", 8), pairs);
            Assert.True(dictionary.Remove("k7"));
            Assert.False(dictionary.ContainsKey("k7"));
            var copy = new KeyValuePair<string, int>[dictionary.Count];
            pairs.CopyTo(copy, 0);
            // The order of the copied pairs is not asserted, so both sides are sorted before they
            // are compared.
            Assert.Equal(Enumerable.Range(0, 2000).Where(i => i != 7).OrderBy(i => i), copy.Select(p => p.Value).OrderBy(i => i));
        }

        [Fact]
        public void DictionaryUsesItsComparerAndStaysWritableAfterPartialReads()
        {
            // With the comparer given here, keys match ignoring case: "K3" finds "k3", and adding
            // "k3" again throws.
            var dictionary = new ChunkyDictionary<string, int>(5000, StringComparer.OrdinalIgnoreCase);
            for (int i = 0; i < 10; i++)
                dictionary.Add("k" + i, i);
            Assert.All(Enumerable.Range(0, 10), i => Assert.True(dictionary.ContainsKey("K" + i)));
            Assert.Throws<ArgumentException>(() => dictionary.Add("k3", 0));
            // Reading only the first item leaves an enumeration unfinished, and the following Add
            // must still succeed.
            dictionary.First();
            dictionary.Add("k10", 10);
            // The keys collection taken here reflects the later removal of "k10". Only ten keys
            // are copied, into slots 2 to 11 of the twelve-slot array.
            ICollection<string> keys = dictionary.Keys;
            Assert.True(keys.Contains("k3"));
            Assert.True(keys.Contains("k4"));
            Assert.True(dictionary.Remove("k10"));
            var copy = new string[12];
            keys.CopyTo(copy, 2);
            // Single-digit keys sort ordinally as k0 to k9, which matches the range.
            Assert.Equal(Enumerable.Range(0, 10).Select(i => "k" + i), copy.Skip(2).OrderBy(k => k, StringComparer.Ordinal));
        }
    }

    public class EntryTests
    {
        [Fact]
        public void BoolEntryTakesOnlyAnotherBoolEntry()
        {
            var entry = new BoolEntry(false);
            entry.Assign(new BoolEntry(true));
            Assert.True(entry.Value);
            // A raw bool is refused with ArgumentOutOfRangeException rather than converted.
            Assert.Throws<ArgumentOutOfRangeException>(() => entry.Assign(true));
        }
    }
}
