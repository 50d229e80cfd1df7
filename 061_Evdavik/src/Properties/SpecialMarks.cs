using System;

namespace Evdavik.Properties {
    [Flags]
    public enum op {
        None = 0,
        Read = 1,
        Write = 2,
        /// <summary>
        /// Assign, Add and Mul each include the Write bit, so a test for Write also matches them;
        /// Assign is 6, Add 10, Mul 18.
        /// </summary>
        Assign = 4+Write,
        Add = 8 + Write,
        Mul = Write + 16,
        /// <summary>Alias of Add.</summary>
        ADD = Add,
        /// <summary>Read and written back (read-modify-write).</summary>
        Update = Read + Write,
        /// <summary>
        /// NotRequired lies far from the other bits, so it can be combined with any access mode.
        /// </summary>
        NotRequired = 1024,
        // Names used by the optimiser and by callers: read/write are the same bits as Read/Write;
        // an outside definition is any write, a scrutation any read.
        read = Read,
        write = Write,
        R = Read,
        W = Write,
        Load = Read,
        set = Assign,
        Definition = Write,
        Scrutation = Read,
        // 084: an effect claims (reads) a position, writes one, or takes it as action input
        claim = Read,
        writes = Write,
        actioninput = Read,
        // 052: a position read and changed (written or added to), or handed on between components
        ReadWrite = Read | Write,
        Read_Write = Read | Write,
        Read_Add = Read | Add,
        add = Add,
        transfer = Read | Write,
        AddMul = Add | Mul,
        Predecessor = 32,
        IgnoreVorjahr = 64,
        rw = Read | Write, // 088: a position an effect reads and writes
        // 043: SET assigns, Writeable is any write, SafeAdd adds
        SET = Assign, Writeable = Write, SafeAdd = Add
    }

    public enum MarkStyle {
        // The name spelling of the mark, eg key name or provider name etc.
        Intrinsic, ProviderIndex, ProviderString, Accessor
    }
}
