// Stands in for VersionUtils of the maker's Basler.Utilities library: formats versions for display
// and reads the code compatibility (CC) number from a device's application version.
// A device version reads "major.minor.CC[.more]", for example "1.02.18" or "1.02.18.0004": the
// third dot-separated part is the CC.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;

namespace Basler.Utilities
{
    public static class VersionUtils
    {
        /// <summary>The first three parts ("1.02.03.04" gives "1.02.03"), or all of it when showFullVersion.</summary>
        public static string FormatVerForBasler(string fullVersion, bool showFullVersion)
        {
            if (showFullVersion || string.IsNullOrEmpty(fullVersion)) return fullVersion ?? "";
            return string.Join(".", fullVersion.Split('.').Take(3));
        }

        /// <summary>fieldCount below 1 takes all the fields of version.</summary>
        public static string FormatVerForBasler(Version version, int fieldCount, bool showFullVersion)
        {
            return FormatVerForBasler(fieldCount < 1 ? version.ToString() : version.ToString(fieldCount), showFullVersion);
        }

        /// <summary>True for dot-separated numbers: three at least when withCC (the CC is the third), else two.</summary>
        public static bool IsValidVersion(string version, bool withCC)
        {
            if (string.IsNullOrWhiteSpace(version)) return false;
            var parts = version.Trim().Split('.');
            return parts.Length >= (withCC ? 3 : 2) && parts.All(p => p.Length > 0 && p.All(char.IsDigit));
        }

        /// <summary>The CC part of a device version: "1.02.18.0004" gives "18".</summary>
        public static string ParseCCFromVersion(string version)
        {
            return version.Trim().Split('.')[2];
        }

        /// <summary>Appends "file name  Version x" for the file's version resource.</summary>
        public static void AppendProdVersionToInfo(string fileName, bool showFullVersion, StringBuilder info)
        {
            var fvi = FileVersionInfo.GetVersionInfo(fileName);
            info.AppendLine(string.Format("{0}  Version {1}", Path.GetFileName(fileName), FormatVerForBasler(fvi.FileVersion, showFullVersion)));
        }
    }
}
