/*
 * Resolves assemblies the runtime cannot find by serving them from resources embedded in the
 * executing assembly. Attach hooks ResolveAssembly onto the current AppDomain's AssemblyResolve
 * event once. For each request, a name already recorded as failed gets null straight from a
 * lock-guarded cache. Otherwise a loaded assembly with the same name and culture is reused, or the
 * lowercased, culture-prefixed name is looked up in assemblyNames, inflated and loaded, with
 * symbols when symbolNames has an entry. Failed names are cached, and retargetable names then fall
 * back to Assembly.Load.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Reflection;
using System.Threading;

namespace Costura
{
    static class AssemblyLoader
    {
        /// <summary>
        /// Guards every read and write of nullCache, because ResolveAssembly checks the cache and
        /// adds to it in separate steps.
        /// </summary>
        static object nullCacheLock = new object();
        /// <summary>
        /// Full requested names whose resolution failed; only key presence matters, since every
        /// value is true.
        /// </summary>
        static Dictionary<string, bool> nullCache = new Dictionary<string, bool>();
        /// <summary>
        /// Maps lowercase short names, prefixed with the culture name for satellite assemblies, to
        /// manifest resource names.
        /// </summary>
        static Dictionary<string, string> assemblyNames;
        static Dictionary<string, string> symbolNames;

        static AssemblyLoader()
        {
          
            assemblyNames = new Dictionary<string, string>();
            symbolNames = new Dictionary<string, string>();              
            // A request such as "EPPlus, Version=…" is lowercased to "epplus" and so maps to
            // "costura.epplus.dll.compressed".
            assemblyNames.Add("costura", "costura.costura.dll.compressed");
            assemblyNames.Add("epplus", "costura.epplus.dll.compressed");
            assemblyNames.Add("ionic.zip", "costura.ionic.zip.dll.compressed");
            
        }

        /// <summary>
        /// Maps a null culture to "" so that a missing culture and the invariant culture's empty
        /// name compare equal in ReadExistingAssembly.
        /// </summary>
        static string CultureToString(CultureInfo culture)
        {
            if (culture == null)
            {
                return "";
            }
            return culture.Name;
        }

        /// <summary>
        /// Matches on simple name and culture only, both case-insensitively, ignoring version and
        /// public key; the first hit in GetAssemblies order wins, and null means none.
        /// </summary>
        static Assembly ReadExistingAssembly(AssemblyName name)
        {
            var currentDomain = AppDomain.CurrentDomain;
            var assemblies = currentDomain.GetAssemblies();

            foreach (var assembly in assemblies)
            {
                var assemblyName = assembly.GetName();
                if (string.Equals(assemblyName.Name, name.Name, StringComparison.InvariantCultureIgnoreCase)
                    && string.Equals(CultureToString(assemblyName.CultureInfo), CultureToString(name.CultureInfo), StringComparison.InvariantCultureIgnoreCase))
                {
                    return assembly;
                }
            }

            return null;
        }

        /// <summary>
        /// Copies in 81920-byte chunks until Read reports 0 bytes.
        /// </summary>
        static void CopyTo(Stream source, Stream destination)
        {
            var buffer = new byte[81920];
            int read;

            while ((read = source.Read(buffer, 0, buffer.Length)) != 0)
            {
                destination.Write(buffer, 0, read);
            }
        }

        /// <summary>
        /// A ".compressed" resource is inflated with Deflate into a MemoryStream rewound to
        /// position 0, so the resource stream can be disposed before returning; any other name
        /// returns the raw resource stream. The caller disposes the result.
        /// </summary>
        static Stream LoadStream(string fullName)
        {
            var currentAssembly = Assembly.GetExecutingAssembly();
            if (fullName.EndsWith(".compressed"))
            {
                using (var gzipStream = currentAssembly.GetManifestResourceStream(fullName))
                using (var deflateStream = new DeflateStream(gzipStream, CompressionMode.Decompress))
                {
                    var memoryStream = new MemoryStream();
                    CopyTo(deflateStream, memoryStream);
                    memoryStream.Position = 0;
                    return memoryStream;
                }
            }

            return currentAssembly.GetManifestResourceStream(fullName);
        }

        static Stream LoadStream(Dictionary<string, string> resourceNames, string name)
        {
            string resourceName;
            // A missing key yields null, which ReadFromEmbeddedResources treats as "not embedded".
            if (resourceNames.TryGetValue(name, out resourceName))
            {
                return LoadStream(resourceName);
            }

            return null;
        }

        static byte[] ReadStream(Stream stream)
        {
            // Sizes the buffer from Length, which the MemoryStream from LoadStream supplies.
            var buffer = new byte[stream.Length];
            stream.Read(buffer, 0, buffer.Length);
            return buffer;
        }

        static Assembly ReadFromEmbeddedResources(Dictionary<string, string> assemblyNames, Dictionary<string, string> symbolNames, AssemblyName requestedAssemblyName)
        {
            var assemblyShortName = requestedAssemblyName.Name.ToLowerInvariant();
            
            if (requestedAssemblyName.CultureInfo != null && !string.IsNullOrEmpty(requestedAssemblyName.CultureInfo.Name))
            {
                // A "de" culture request for "Costura" becomes "de.costura"; a neutral culture
                // leaves just "costura".
                assemblyShortName = requestedAssemblyName.CultureInfo.Name + "." + assemblyShortName;
            }

            byte[] assemblyData;
            using (var stream = LoadStream(assemblyNames, assemblyShortName))
            {
                if (stream == null)
                {
                    return null;
                }
                assemblyData = ReadStream(stream);
            }

            // Symbols are optional; without a matching entry the assembly is loaded from its bytes
            // alone.
            using (var stream = LoadStream(symbolNames, assemblyShortName))
            {
                if (stream != null)
                {
                    var symbolsData = ReadStream(stream);
                    return Assembly.Load(assemblyData, symbolsData);
                }
            }

            return Assembly.Load(assemblyData);
        }

        public static Assembly ResolveAssembly(object sender, ResolveEventArgs e)
        {
            lock(nullCacheLock)
            {
                // Skips the loaded-assembly scan and the resource lookup for names already known
                // to fail.
                if (nullCache.ContainsKey(e.Name))
                {
                    return null;
                }
            }

            var requestedAssemblyName = new AssemblyName(e.Name);

            // Reusing an assembly that is already loaded avoids loading a second copy of the same
            // bytes.
            var existingAssembly = ReadExistingAssembly(requestedAssemblyName);
            if (existingAssembly != null)
            {
                return existingAssembly;
            }

            var assembly = ReadFromEmbeddedResources(assemblyNames, symbolNames, requestedAssemblyName);

            if (assembly == null)
            {
                lock(nullCacheLock)
                {
                    nullCache[e.Name] = true;
                }

                // The fallback runs only for retargetable names, after the failure has been
                // cached.
                if ((requestedAssemblyName.Flags & AssemblyNameFlags.Retargetable) != 0)
                {
                    // This is needed to load retargeted versions of mscorlib (with Facades)
                    assembly = Assembly.Load(requestedAssemblyName);
                }
            }

            return assembly;
        }


        static int isAttached;

        public static void Attach()
        {
            // Exchange stores 1 and returns the previous value, so only the first call subscribes
            // the handler.
            if (Interlocked.Exchange(ref isAttached, 1) == 1)
            {
                return;
            }

            AppDomain.CurrentDomain.AssemblyResolve += ResolveAssembly;
        }
    }
}
