/*
 * Abstracts licence file storage: writing an activated licence, listing licence file names,
 * reading one file's text, and deleting files.
 */
using System.Collections.Generic;

namespace SolroTo.Licensing.Client.Contracts.Data
{
    public interface ILicenseFileSystemAdapter
    {
        void WriteActivatedLicenseToDisk(ActivatedLicense activatedLicense);
        IEnumerable<string> GetAllLicenseFileNames();
        string ReadAllTextFromActivatedLicenseFile(string fileName);
        void TryDeleteLicenseFiles(IEnumerable<string> licenseFileNames);
    }
}
