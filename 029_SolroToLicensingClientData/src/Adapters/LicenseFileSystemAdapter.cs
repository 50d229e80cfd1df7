/*
 * Keeps activated licenses as JSON files in one isolated storage directory, and lets callers list,
 * read and delete them by bare file name. Each method joins the storage path and a file name by
 * plain concatenation, so the path needs a trailing separator, as in "License/", for files to sit
 * inside the directory. GetAllLicenseFileNames returns the names that the read and delete methods
 * expect.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.IsolatedStorage;
using SolroTo.Licensing.Client.Contracts.Data;
using Newtonsoft.Json;

namespace SolroTo.Licensing.Client.Data.Adapters
{ 
    public class LicenseFileSystemAdapter: ILicenseFileSystemAdapter
    {
        private readonly IsolatedStorageFile _isolatedStorageFile;
        private readonly string _licenseStoragePath;
        
        public LicenseFileSystemAdapter(IsolatedStorageFile isolatedStorageFile,string licenseStoragePath)
        {
            _isolatedStorageFile = isolatedStorageFile;
            // Mono on Linux reads '\' as part of a name and a leading '/' as rooted, so there the
            // path becomes relative with '/' ("\License\" -> "License/").
            _licenseStoragePath = Path.DirectorySeparatorChar == '\\' ? licenseStoragePath : licenseStoragePath.Replace('\\', '/').TrimStart('/');
        }

        public void WriteActivatedLicenseToDisk(ActivatedLicense activatedLicense)
        {
            // The directory is created on the first write only, and later writes reuse it.
            if (!_isolatedStorageFile.DirectoryExists(_licenseStoragePath))
            {
                _isolatedStorageFile.CreateDirectory(_licenseStoragePath);
            }

            // A new GUID names every file, so each write adds a file and never replaces one; older
            // licenses stay until TryDeleteLicenseFiles removes them.
            using (var stream = new StreamWriter(_isolatedStorageFile.CreateFile(_licenseStoragePath + Guid.NewGuid().ToString() + Constants.LicenseFileExtension)))
            {
                stream.Write(JsonConvert.SerializeObject(activatedLicense));
            }
        }

        public IEnumerable<string> GetAllLicenseFileNames()
        {
            if (!_isolatedStorageFile.DirectoryExists(_licenseStoragePath))
            {
                // A missing directory yields an empty list instead of a lookup on a path that does
                // not exist.
                return new List<string>();
            }
            return _isolatedStorageFile.GetFileNames(_licenseStoragePath + "*" + Constants.LicenseFileExtension);
        }

        public string ReadAllTextFromActivatedLicenseFile(string fileName)
        {
            // FileMode.Open throws when the file is gone, and nothing here catches it.
            using (var stream = _isolatedStorageFile.OpenFile(_licenseStoragePath + fileName, FileMode.Open))
            {
                using (var reader = new StreamReader(stream))
                {
                    return reader.ReadToEnd();
                }
            }
        }

        public void TryDeleteLicenseFiles(IEnumerable<string> licenseFileNames)
        {
            foreach (var fileName in licenseFileNames)
            {
                try
                {
                    // A failed delete is swallowed so the remaining files are still tried.
                    _isolatedStorageFile.DeleteFile(_licenseStoragePath + fileName);
                }
                catch (Exception)
                {
                   //what else can we do?
                }
            }
        }
    }
}
