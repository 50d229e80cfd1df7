// Stand-in for the NuGet package ExcelDataReader.DataSet (not available here): the AsDataSet
// extension of ExcelDataReader with the configuration members 045 InsuranceImport uses.
using System;
using System.Data;

namespace ExcelDataReader
{
    public class ExcelDataSetConfiguration
    {
        public Func<IExcelDataReader, ExcelDataTableConfiguration> ConfigureDataTable { get; set; }
    }

    public class ExcelDataTableConfiguration
    {
        public string EmptyColumnNamePrefix { get; set; } = "Column";
        public bool UseHeaderRow { get; set; }
    }

    public static class ExcelDataReaderExtensions
    {
        /// <summary>One DataTable per sheet, named like the sheet; cells keep the reader's values (DBNull when empty).</summary>
        public static DataSet AsDataSet(this IExcelDataReader self, ExcelDataSetConfiguration configuration = null)
        {
            var result = new DataSet();
            self.Reset();
            do
            {
                var tableConfig = configuration?.ConfigureDataTable?.Invoke(self) ?? new ExcelDataTableConfiguration();
                var table = new DataTable(self.Name);
                bool first = true;
                while (self.Read())
                {
                    if (first)
                    {
                        for (int i = 0; i < self.FieldCount; i++)
                        {
                            var name = tableConfig.UseHeaderRow ? Convert.ToString(self.GetValue(i)) : null;
                            if (string.IsNullOrEmpty(name) || table.Columns.Contains(name)) name = tableConfig.EmptyColumnNamePrefix + i;
                            // Every column is typed object in this stub, while the package, with
                            // its default UseColumnDataType, gives a column the type its cell
                            // values share.
                            table.Columns.Add(name, typeof(object));
                        }
                        first = false;
                        if (tableConfig.UseHeaderRow) continue;
                    }
                    var row = table.NewRow();
                    for (int i = 0; i < Math.Min(self.FieldCount, table.Columns.Count); i++) row[i] = self.GetValue(i) ?? DBNull.Value;
                    table.Rows.Add(row);
                }
                result.Tables.Add(table);
            } while (self.NextResult());
            return result;
        }
    }
}
