// Stands in for UserConfigurationData of the maker's Basler.Utilities library: one object of type T kept as
// XML in a file of the user's application data (company\application\v<version>\<type>.xml), or of all
// users' when allUsers.
using System;
using System.IO;
using System.Xml.Serialization;

namespace Basler.Utilities
{
    public class UserConfigurationData<T> where T : class
    {
        private readonly XmlSerializer serializer = new XmlSerializer(typeof(T));
        private string path;

        public UserConfigurationData(T data, string appName, string companyName, int version = 1, bool allUsers = false)
        {
            string root = Environment.GetFolderPath(allUsers ? Environment.SpecialFolder.CommonApplicationData : Environment.SpecialFolder.ApplicationData);
            path = Path.Combine(root, companyName ?? "", appName ?? "", "v" + version, typeof(T).Name + ".xml");
        }

        /// <summary>Reads the kept object into data; false (data untouched) when none is kept or it can't be read.</summary>
        public bool Restore(ref T data)
        {
            if (!File.Exists(FilePath)) return false;
            try
            {
                using (FileStream file = File.OpenRead(FilePath)) data = (T)serializer.Deserialize(file);
                return true;
            }
            catch (InvalidOperationException)
            {
                return false;
            }
        }

        public bool Save(T data)
        {
            try
            {
                Directory.CreateDirectory(Path.GetDirectoryName(FilePath));
                using (FileStream file = File.Create(FilePath)) serializer.Serialize(file, data);
                return true;
            }
            catch (IOException)
            {
                return false;
            }
            catch (UnauthorizedAccessException)
            {
                return false;
            }
        }

        /// <summary>Ends the use of this object; the kept file stays.</summary>
        public void Destroy() { path = null; }

        private string FilePath => path ?? throw new ObjectDisposedException(GetType().Name);
    }
}
