/*
 * Internal disposable loop buffer contract: creating and adding rows, closing writing, and reading
 * rows by loop index or vectors by position in a row.
 */
using System;

namespace Evdavik.DropZone
{
    internal interface ILoopBuf : IDisposable
    {
        int Loops { get; }
        bool ExpensiveReading { get; }
        void GetVector(int IndexInRow,BufVector vector);
        void GetVectorPreSorted(int IndexInRow, BufVector vector);
        void GetVectors(int[] IndexInRow, BufVector[] vector);
        void GetVectors(int StartInRow, int count, BufVector[] vector);
        void GetRow(int loop,ref BufRow row);
        BufRow CreateRow();
        void AddRow(BufRow row);
        void CloseWriting();
    }
}
