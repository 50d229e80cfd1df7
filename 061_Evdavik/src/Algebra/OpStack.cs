using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Algebra
{
    /// <summary>
    /// simple stack data structure to hold the run-time parameters for non leaf expressions
    /// <para/>
    /// only one instance is used per expression tree. The build process has to ensure that
    /// to api caller receives always access to a stack, with the same amount of Push operations
    /// than Pop operations
    /// </summary>
    public class OpStack : IEnumerable
    {
        public object custom;
        private object[] items;
        private int nLength;
        private int nCapacity;

        private List<object[]> args;

        private object[] args0;
        private object[] args1;
        private object[] args2;

        /// <summary>
        /// new OpStack with capacity 16
        /// </summary>
        public OpStack()
        {
            SetCapacity(16);
            InitArgs();
        }

        /// <summary>
        /// new OpStack with initial capacity
        /// <para/>
        /// no need to call it, if you do not know the size for capacity
        /// </summary>
        /// <param name="initialCapacity"></param>
        public OpStack(int initialCapacity)
        {
            SetCapacity(initialCapacity);
            InitArgs();
        }

        private void InitArgs()
        {
            args = new List<object[]>(6);
            args.Add(new object[0]);
            args.Add(new object[1]);
            args.Add(new object[2]);
            args0 = args[0];
            args1 = args[1];
            args2 = args[2];
        }

        /// <summary>
        /// Pops in reverse so arguments[0] holds the earliest pushed value; the returned array is
        /// shared per count and is overwritten by the next call with the same count.
        /// </summary>
        public object[] GetArguments(int nCount)
        {
            object[] arguments = GetArgumentsEmpty(nCount);

            for (int i = nCount - 1; i >= 0; --i)
                arguments[i] = Pop();

            return arguments;
        }

        public object[] GetArguments0()
        {
            return args0;
        }

        public object[] GetArguments1()
        {
            // Reuses one cached one-element array, so callers must consume it before the next
            // GetArguments1 call.
            args1[0] = Pop();
            return args1;
        }

        public object[] GetArguments2()
        {
            // The top of the stack is the last pushed operand, so it becomes the second argument;
            // pushes of a then b give [a, b].
            args2[1] = Pop();
            args2[0] = Pop();
            return args2;
        }

        public object[] GetArguments3()
        {
            // GetArgumentsEmpty(3) fills args[3] if it is still null, so the args[3] returned
            // below is this same array.
            var result = GetArgumentsEmpty(3);
            result[2] = Pop();
            result[1] = Pop();
            result[0] = Pop();
            return args[3];
        }

        public object[] GetArguments4()
        {
            var result = GetArgumentsEmpty(4);
            result[3] = Pop();
            result[2] = Pop();
            result[1] = Pop();
            result[0] = Pop();
            return args[4];
        }

        /// <summary>
        /// Grows the cache with null slots up to nCount and creates each array size lazily on first
        /// use, one array per size.
        /// </summary>
        public object[] GetArgumentsEmpty(int nCount)
        {
            while (nCount >= args.Count)
                args.Add(null);
            if (args[nCount] == null)
                args[nCount] = new object[nCount];
            return args[nCount];
        }

        public object Pop()
        {
            if (nLength == 0) throw new InvalidOperationException("Stack is empty");
            return items[--nLength];
        }

        public object Peek()
        {
            if (nLength == 0) throw new InvalidOperationException("Stack is empty");
            return items[nLength - 1];
        }

        public void Push(object value)
        {
            // Grows in steps of 8 instead of doubling; a 16-slot stack reaches 24 on the 17th
            // push.
            if (nLength == nCapacity)
                SetCapacity(nCapacity + 8);
            items[nLength++] = value;
        }

        /// <summary>
        /// Only the first nLength items are copied, so a capacity below Count would throw from
        /// Array.Copy.
        /// </summary>
        public void SetCapacity(int capacity)
        {
            if (items == null)
            {
                items = new Object[capacity];
            }
            else
            {
                var others = new Object[capacity];
                Array.Copy(items, others, nLength);
                items = others;
            }
            nCapacity = capacity;
        }

        public int Count { get { return nLength; } }

        /// <summary>
        /// Only moves the top index, with no range check, and leaves the dropped references in the
        /// array.
        /// </summary>
        public void ShrinkTo(int length)
        {
            nLength = length;
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            // Enumerates from the top down, in the order Pop would return the items.
            return items.Take(nLength).Reverse().GetEnumerator();
        }
    }
}
