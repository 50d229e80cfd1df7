/*
 * Holds imported cell values, the chosen import mode and its optional cut-off date.
 */
using System;

namespace Evdavik.ExcImport
{
    public class ImportExcelData
    {
        public DateTime? ImportDate { get; set; }

        public object[,] ImportedTable { get; set; }

        public ImportMode ImportMode { get; set; }
    }
}
