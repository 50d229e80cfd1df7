/*
 * Walks a tree of ZArray element arrays in depth-first order, where an element with a Furcation
 * opens a nested array. Both enumerators keep the same state: the array being read, the index in
 * it, the current element, and a stack of (array, index) pairs for forks still to be resumed. The
 * forward walk yields a forking element before its branch, and the backward walk yields it after.
 * So for trees where no array forks on its last element, the two orders are reverses of each
 * other.
 */
using Evdavik.Properties;
using System;
using System.Collections;
using System.Collections.Generic;

namespace norlebex.Risiken.Zielwert
{
    public class ZList
    {
        public ZArray root { get; set; }

        public ZList()
        {
        }

        /// <summary>
        /// Forward order: for Root [A, B, C] where B.Furcation is [X, Y], MoveNext yields A, B, X,
        /// Y, C and then returns false.
        /// </summary>
        public class ZEnumeratorForward : IEnumerator<ZElement>
        {
            private readonly ZArray Root;
            /// <summary>
            /// Each entry saves the array and index of a forking element, so that once its branch
            /// ends the walk can resume at index + 1.
            /// </summary>
            private readonly Stack<Tuple<ZArray, int>> Stack;

            private ZArray m_currentArray;
            private int m_currentIndex;
            private ZElement m_current;

            public ZEnumeratorForward(ZArray root)
            {
                Root = root;
                Stack = new Stack<Tuple<ZArray, int>>();
            }

            public ZElement Current => m_current;
            object IEnumerator.Current => m_current;

            public void Dispose() { }
            /// <summary>
            /// The first call, with m_current and m_currentArray both null, starts at
            /// Root.Elements[0]. After the end, m_current is null but m_currentArray is not, so
            /// MoveNext keeps returning false until Reset. Every array reached must hold at least
            /// one element, because element 0 is read without a length check.
            /// </summary>
            public bool MoveNext()
            {
                if (m_current == null)
                {
                    if (m_currentArray == null)
                    {
                        if (Root == null)
                            return false;
                        m_currentArray = Root;
                        m_currentIndex = 0;
                        m_current = m_currentArray.Elements[m_currentIndex];
                        return true;
                    }
                    else
                        return false;
                }

                // The fork itself was already returned, so this step enters its branch. The step
                // after the branch needs an element at index + 1, which a last element lacks.
                if (m_current.Furcation != null)
                {
                    if (m_currentIndex == m_currentArray.Elements.Length - 1)
                        throw new InvalidOperationException("furcation on the last element is not allowed");
                    Stack.Push(new Tuple<ZArray, int>(m_currentArray, m_currentIndex));
                    m_currentArray = m_current.Furcation;
                    m_currentIndex = 0;
                    m_current = m_currentArray.Elements[m_currentIndex];
                    return true;
                }

                m_currentIndex++;
                if (m_currentIndex < m_currentArray.Elements.Length)
                {
                    m_current = m_currentArray.Elements[m_currentIndex];
                    return true;
                }

                // At the end of an array, an empty stack ends the walk; otherwise the walk goes on
                // with the element after the saved fork.
                if (Stack.Count == 0)
                {
                    m_current = null;
                    return false;
                }

                var t = Stack.Pop();
                m_currentArray = t.Item1;
                m_currentIndex = t.Item2 + 1;
                m_current = m_currentArray.Elements[m_currentIndex];
                return true;

            }
            /// <summary>
            /// m_currentIndex is not cleared here because the next MoveNext sets it again when it
            /// starts at the root.
            /// </summary>
            public void Reset()
            {
                m_currentArray = null;
                m_current = null;
                Stack.Clear();
            }
        }

        /// <summary>
        /// Backward order: for the same tree, MoveNext yields C, Y, X, B, A.
        /// </summary>
        public class ZEnumeratorBackward : IEnumerator<ZElement>
        {
            private readonly ZArray Root;
            private readonly Stack<Tuple<ZArray, int>> Stack;

            private ZArray m_currentArray;
            private int m_currentIndex;
            private ZElement m_current;

            public ZEnumeratorBackward(ZArray root)
            {
                Root = root;
                Stack = new Stack<Tuple<ZArray, int>>();
            }

            public ZElement Current => m_current;
            object IEnumerator.Current => m_current;

            public void Dispose() { }
            public bool MoveNext()
            {
                if (m_current == null)
                {
                    if (m_currentArray == null)
                    {
                        if (Root == null)
                            return false;
                        m_currentArray = Root;
                        m_currentIndex = m_currentArray.Elements.Length - 1;
                        m_current = m_currentArray.Elements[m_currentIndex];
                        return true;
                    }
                    else
                        return false;
                }

                // At the start of a branch, popping returns the forking element itself, at its
                // saved index rather than index + 1, because going backward a fork follows its
                // branch.
                if (m_currentIndex == 0)
                {
                    if (Stack.Count == 0)
                    {
                        m_current = null;
                        return false;
                    }

                    var t = Stack.Pop();
                    m_currentArray = t.Item1;
                    m_currentIndex = t.Item2;
                    m_current = m_currentArray.Elements[m_currentIndex];
                    return true;
                }

                m_currentIndex--;
                m_current = m_currentArray.Elements[m_currentIndex];
                // Stepping onto a fork drops straight to the last element of its branch. The fork
                // is returned when the walk climbs back out.
                if (m_current.Furcation != null)
                {
                    if (m_currentIndex == m_currentArray.Elements.Length - 1)
                        throw new InvalidOperationException("furcation on the last element is not allowed");
                    Stack.Push(new Tuple<ZArray, int>(m_currentArray, m_currentIndex));
                    m_currentArray = m_current.Furcation;
                    m_currentIndex = m_currentArray.Elements.Length - 1;
                    m_current = m_currentArray.Elements[m_currentIndex];
                }

                return true;
            }
            public void Reset()
            {
                m_currentArray = null;
                m_current = null;
                Stack.Clear();
            }
        }
    }


    /// <summary>
    /// Immutable: all three values are fixed in the constructor.
    /// </summary>
    public class ZPosition
    {
        public int Index { get; }
        public string Name { get; }
        public int OffsetPeriod { get; }

        public ZPosition(int index, string name, int offsetPeriod)
        {
            Index = index;
            Name = name;
            OffsetPeriod = offsetPeriod;
        }
    }
}
