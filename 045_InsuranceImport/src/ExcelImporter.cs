/*
 * Reads insurance policies from an Excel Open XML workbook using ExcelDataReader, in two separate
 * passes over a stream. GetWorkSheets lists the sheet names so a sheet can be chosen, and Import
 * then reads the chosen sheet with its first row as column headers, turning each further row into
 * an Insurance. Each call needs its own stream positioned at the workbook's start. Field does
 * every cell conversion, so any bad cell surfaces as an InvalidOperationException.
 */
using ExcelDataReader;
using System;
using System.Data;
using System.IO;
using System.Linq;

namespace InsuranceImport
{
    internal static class ExcelImporter
    {
        public static WorkSheet[] GetWorkSheets(Stream stream)
        {
            // The whole workbook is read into a DataSet just to collect the table names, one
            // WorkSheet per sheet.
            using (var readerFactory = ExcelReaderFactory.CreateOpenXmlReader(stream))
                return readerFactory.AsDataSet().Tables.OfType<DataTable>().Select(t => new WorkSheet(t.TableName)).ToArray();
        }

        public static Insurance[] Import(Stream stream, WorkSheet workSheet)
        {
            using (var reader = ExcelReaderFactory.CreateOpenXmlReader(stream))
            {
                // UseHeaderRow makes the first row supply the column names that Field looks up, so
                // it is not returned as data.
                var dataTable = reader
                    .AsDataSet(new ExcelDataSetConfiguration() { ConfigureDataTable = _ => new ExcelDataTableConfiguration() { UseHeaderRow = true } })
                    .Tables
                    .OfType<DataTable>()
                    .SingleOrDefault(t => t.TableName == workSheet.Name);

                // SingleOrDefault also throws InvalidOperationException if two tables share the
                // name.
                if (dataTable == null) throw new InvalidOperationException($"Excel contains no worksheet '{workSheet}'");

                // ToArray converts every row before returning, so one bad cell fails the whole
                // sheet and no rows are returned.
                return dataTable
                 .Rows
                 .OfType<DataRow>()
                 .Select(r => new Insurance()
                 {
                     Deckungsumfang = Field<string>(r, "Deckungsumfang").Trim(),
                     Versicherungssumme = Field<double>(r, "Versicherungssumme"),
                     Selbstbehalt = Field<double>(r, "Selbstbehalt"),
                     Höchstentschädigung = Field<double>(r, "Höchstentschädigung"),
                     Versicherer = Field<string>(r, "Versicherer").Trim(),
                     VersicherungsNummer = Field<string>(r, "VS-Nr.").Trim(),
                     Prämie = Field<double>(r, "Prämie"),
                     Beginn = Field<DateTime>(r, "Beginn"),
                     Ende = Field<DateTime>(r, "Ende"),
                     Besonderheiten = Field<string>(r, "Besonderheiten").Trim(),
                 })
                 .ToArray();
            }
        }

        /// <summary>
        /// An unknown column name or a failed conversion is rethrown as InvalidOperationException
        /// naming the column and target type, keeping the original as inner exception.
        /// </summary>
        private static T Field<T>(DataRow r, string columnName)
        {
            try
            {
                return (T)Convert.ChangeType(r[columnName], typeof(T));
            }
            catch (Exception ex)
            {
                throw new InvalidOperationException("Error retrieving " + columnName + " as " + typeof(T).Name, ex);
            }
        }
    }
}
