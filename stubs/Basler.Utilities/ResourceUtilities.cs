// Stands in for ResourceUtilities of the maker's Basler.Utilities library: reads files, images and
// icons embedded in the calling assembly, found by file name at the end of the resource name.
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace Basler.Utilities
{
    public static class ResourceUtilities
    {
        /// <summary>Writes the embedded resource to fileName.</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void GetEmbeddedFile(string resourceName, string fileName)
        {
            using (var source = Open(Assembly.GetCallingAssembly(), resourceName))
            using (var target = File.Create(fileName))
                source.CopyTo(target);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Image GetEmbeddedImage(string resourceName)
        {
            using (var source = Open(Assembly.GetCallingAssembly(), resourceName))
                return new Bitmap(Image.FromStream(source));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static Icon GetEmbeddedIcon(string resourceName)
        {
            using (var source = Open(Assembly.GetCallingAssembly(), resourceName))
                return new Icon(source);
        }

        private static Stream Open(Assembly assembly, string resourceName)
        {
            string name = assembly.GetManifestResourceNames().FirstOrDefault(n =>
                n.Equals(resourceName, StringComparison.OrdinalIgnoreCase) ||
                n.EndsWith("." + resourceName, StringComparison.OrdinalIgnoreCase));
            if (name == null)
                throw new FileNotFoundException("Embedded resource not found in " + assembly.GetName().Name, resourceName);
            return assembly.GetManifestResourceStream(name);
        }
    }
}
