/*
 * Lazy sequence helpers that run only as their result is enumerated. Append yields every source
 * item followed by one extra element, and Join places a generated value between each neighbouring
 * pair.
 */
using System;
using System.Collections.Generic;

namespace RiskExport
{
    internal static class EnumerableExtensions
    {
        public static IEnumerable<T> Append<T>(this IEnumerable<T> source, T element)
        {
            foreach (var item in source)
            {
                yield return item;
            }

            yield return element;
        }

        public static IEnumerable<T> Join<T>(this IEnumerable<T> source, Func<T, T, T> generator)
            where T : class
        {
            var first = true;
            var prev = default(T);
            foreach (var elem in source)
            {
                if (first)
                {
                    yield return elem;
                    // prev holds the immediate predecessor, so every generator call receives the
                    // neighbouring pair.
                    prev = elem;
                    first = false;
                }
                else
                {
                    // A null from the generator adds nothing for that pair. For example, [a, b, c]
                    // yields a, g(a,b), b, g(b,c), c, and an empty source yields nothing.
                    var between = generator(prev, elem);
                    if (between is not null)
                    {
                        yield return between;
                    }

                    yield return elem;
                    prev = elem;
                }
            }
        }
    }
}
