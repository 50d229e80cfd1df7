/*
 * Flags describing a result's computation: low bits mark constant or synonym results, bits 0x0010
 * to 0x0040 further kinds, a three-bit source code sits under SourceMask, and the upper sixteen
 * bits hold a blob index.
 */
using System;

namespace Evdavik.DropZone
{
    [Flags]
    public enum ResultComputation
    {
        Unknown        = 0x0000,
        ConstantResult = 0x0001,
        SynonymResult  = 0x0002,

        Blob           = 0x0010,
        Common         = 0x0020,
        Coded          = 0x0040,
        ExternalSource = 0x0100,
        DataSource     = 0x0200,
        LockableSource = 0x0300,
        OtherPropertySource= 0x400,
        DestinySource  = 0x0500,
        NoSource       = 0x0600,
        /// <summary>
        /// Source codes are numbers, not single bits: LockableSource 0x0300 equals
        /// ExternalSource|DataSource, so compare (value &amp; SourceMask) with a code rather than
        /// using HasFlag.
        /// </summary>
        SourceMask     = 0x0700,
        BlobIndexMask  =unchecked((int) 0xFFFF0000),
        // names the result techniques set (one source code each, Common for aggregated results)
        SourceReference = ExternalSource,
        PropertyValues = DataSource,
        SourceReferenceLocked = LockableSource,
        PropertyMethod = OtherPropertySource,
        SourceDestiny = DestinySource,
        SourceInvalid = NoSource,
        SourceSteadyConstant = ConstantResult,
        AggregateCommon = Common,
    }
}
