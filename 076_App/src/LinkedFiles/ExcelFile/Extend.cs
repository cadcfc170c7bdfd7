/*
 * Pairs items of two sequences whose keys are equal, one to one. Both sides are sorted by key. A
 * single index then walks the sorted inner list while the outer items are visited in key order, so
 * each inner item can match at most one outer item.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace App.LinkedFiles.ExcelFile
{
    public static class Extend
    {
        /// <summary>
        /// 連結奇數資料
        /// </summary>
        public static IEnumerable<TResult> SingleJoin<TOuter, TInner, TKey, TResult>(
            this IEnumerable<TOuter> outer,
            IEnumerable<TInner> inner,
            Func<TOuter, TKey> outerKeySelector,
            Func<TInner, TKey> innerKeySelector,
            Func<TOuter, TInner, TResult> resultSelector) where TKey : IComparable
        {
            var leftSidedData = outer.OrderBy(outerKeySelector);
            var rightSidedData = inner.OrderBy(innerKeySelector);
            var rightSoftedList = rightSidedData.ToList();
            var index = 0;
            var ret = new List<TResult>();
            foreach (var leftItem in leftSidedData)
            {
                var outerKey = outerKeySelector(leftItem);
                // The index is never reset, so inner items below an earlier outer key are not
                // revisited.
                for (; index < rightSoftedList.Count; index++)
                {
                    var innerKey = innerKeySelector(rightSoftedList[index]);
                    var compareResult = innerKey.CompareTo(outerKey);
                    if (compareResult == 0)
                    {
                        ret.Add(resultSelector(leftItem, rightSoftedList[index]));
                        // Consuming the match keeps pairs one to one. For outer keys 3,5 and inner
                        // keys 3,5,5, this yields two pairs and leaves the second 5 unused.
                        index++;
                        break;
                    }

                    if (compareResult == -1)
                    {
                        continue;
                    }

                    if (compareResult > 0)
                    {
                        break;
                    }
                }
            }

            return ret;
        }
    }
}
