// Stands in for ZipTools of the maker's Basler.Utilities library: compresses and expands the byte
// arrays the program stores (zipped SCL XML in the databases), in the gzip format.
using System.IO;
using System.IO.Compression;

namespace Basler.Utilities
{
    public static class ZipTools
    {
        public static byte[] CompressByteArray(byte[] data)
        {
            using (var output = new MemoryStream())
            {
                using (var gzip = new GZipStream(output, CompressionMode.Compress))
                    gzip.Write(data, 0, data.Length);
                return output.ToArray();
            }
        }

        public static byte[] DecompressByteArray(byte[] data)
        {
            using (var gzip = new GZipStream(new MemoryStream(data), CompressionMode.Decompress))
            using (var output = new MemoryStream())
            {
                gzip.CopyTo(output);
                return output.ToArray();
            }
        }
    }
}
