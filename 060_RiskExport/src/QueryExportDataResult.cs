/*
 * Outcome of querying export data: either Success or EmptyResult, nothing else.
 */
using RiskExport.Model;

namespace RiskExport
{
    internal enum QueryExportDataResult
    {
        Success,
        EmptyResult
    }
}
