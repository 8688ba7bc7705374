/*
 * Resolves assembly requests the runtime cannot satisfy by loading them from resources embedded in
 * the executing assembly. Attach subscribes ResolveAssembly to the current domain's
 * AssemblyResolve event once. Each request is answered first from assemblies already loaded, then
 * from a resource looked up by lowercase name with an optional culture prefix, decompressed when
 * its resource name ends in '.compressed'. Names that could not be found are remembered in a
 * lock-guarded cache, so repeat requests return null at once.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Threading;
using System.IO.Compression;

namespace Costura
{
    internal static partial class AssemblyLoader
    {
        /// <summary>
        /// Guards nullCache, since AssemblyResolve can be raised on several threads at once.
        /// </summary>
        static object nullCacheLock = new object();
        static Dictionary<string, bool> nullCache = new Dictionary<string, bool>();
		
        /// <summary>
        /// Map lookup keys to manifest resource names. A key is the lowercase assembly name,
        /// prefixed with the culture name for satellite assemblies, and symbolNames uses the same
        /// keys for debug symbols.
        /// </summary>
        static Dictionary<string, string> assemblyNames = new Dictionary<string, string>();
        static Dictionary<string, string> symbolNames = new Dictionary<string, string>();
        
		static AssemblyLoader()
		{
			assemblyNames.Add("costura", "costura.costura.dll.compressed");
			assemblyNames.Add("epplus", "costura.epplus.dll.compressed");
			assemblyNames.Add("ionic.zip", "costura.ionic.zip.dll.compressed");
		}

        /// <summary>
        /// A null culture and the invariant culture both map to an empty name, so they compare as
        /// equal.
        /// </summary>
        static string CultureToString(CultureInfo culture)
        {
            if (culture == null)
            {
                return "";
            }
            return culture.Name;
        }

        static Assembly ReadExistingAssembly(AssemblyName name)
        {
            var currentDomain = AppDomain.CurrentDomain;
            var assemblies = currentDomain.GetAssemblies();

            foreach (var assembly in assemblies)
            {
                var assemblyName = assembly.GetName();

                // Matching ignores version and public key: any loaded assembly with the same
                // simple name and culture, compared case-insensitively, is returned.
                var cultureMatches = String.Equals(CultureToString(assemblyName.CultureInfo), CultureToString(name.CultureInfo), StringComparison.InvariantCultureIgnoreCase);
                var nameMatches = String.Equals(assemblyName.Name, name.Name, StringComparison.InvariantCultureIgnoreCase);
                if (nameMatches && cultureMatches)
                {
                    return assembly;
                }
            }

            return null;
        }

        static void CopyTo(Stream source, Stream destination)
        {
            var array = new byte[81920];
            int count;
            while ((count = source.Read(array, 0, array.Length)) != 0)
            {
                destination.Write(array, 0, count);
            }
        }

        static Stream LoadStream(string fullName)
        {
            var assembly = Assembly.GetExecutingAssembly();
            if (fullName.EndsWith(".compressed"))
            {
                using (var compressedStream = assembly.GetManifestResourceStream(fullName))
                using (var deflateStream = new DeflateStream(compressedStream, CompressionMode.Decompress))
                {
                    // The decompressed bytes are copied into memory because the resource and
                    // deflate streams are disposed when the using blocks end. The position is
                    // reset so the caller reads from the start.
                    var memStream = new MemoryStream();
                    CopyTo(deflateStream, memStream);
                    memStream.Position = 0;

                    return memStream;
                }
            }

            return assembly.GetManifestResourceStream(fullName);
        }

        static Stream LoadStream(Dictionary<string, string> resourceNames, string name)
        {
            string resourceName;
            if (resourceNames.TryGetValue(name, out resourceName))
                return LoadStream(resourceName);

            return null;
        }

        static Assembly ReadFromEmbeddedResources(Dictionary<string, string> assemblyNames, Dictionary<string, string> symbolNames, AssemblyName requestedAssemblyName)
        {
            var requestedName = requestedAssemblyName.Name.ToLowerInvariant();
            // For example, a request for 'EPPlus' with culture 'de' becomes the key 'de.epplus',
            // while a neutral request stays 'epplus'.
            if (requestedAssemblyName.CultureInfo != null && !String.IsNullOrEmpty(requestedAssemblyName.CultureInfo.Name))
            {
                requestedName = requestedAssemblyName.CultureInfo.Name + "." + requestedName;
            }

            using (var assemblyStream = LoadStream(assemblyNames, requestedName))
            {
                if (assemblyStream == null)
                    return null;

                var assemblyRawBytes = ReadStream(assemblyStream);

                //Attempt to load symbol file
                using (var symbolsStream = LoadStream(symbolNames, requestedName))
                {
                    if (symbolsStream != null)
                    {
                        var symbolsRawBytes = ReadStream(symbolsStream);

                        // When a symbols resource exists under the same key, it is loaded together
                        // with the raw image; otherwise the assembly is loaded from its bytes
                        // alone.
                        return Assembly.Load(assemblyRawBytes, symbolsRawBytes);
                    }
                }

                return Assembly.Load(assemblyRawBytes);
            }
        }

        public static Assembly ResolveAssembly(object sender, ResolveEventArgs e)
        {
            lock (nullCacheLock)
            {
                if (nullCache.ContainsKey(e.Name))
                {
                    return null;
                }
            }

            var assemblyName = new AssemblyName(e.Name);
            var existingAssembly = ReadExistingAssembly(assemblyName);
            if (existingAssembly != null)
            {
                return existingAssembly;
            }

            var assembly = ReadFromEmbeddedResources(assemblyNames, symbolNames, assemblyName);
            if (assembly == null)
            {
                lock (nullCacheLock)
                {
                    // The miss is cached before Assembly.Load below, so if that load raises
                    // AssemblyResolve again for the same name, the handler returns null at once
                    // instead of recursing.
                    nullCache[e.Name] = true;
                }

                if (assemblyName.Flags.HasFlag(AssemblyNameFlags.Retargetable))
                {
                    assembly = Assembly.Load(assemblyName);
                }
            }

            return assembly;
        }

        static int isAttached;

        public static void Attach()
        {
            // Interlocked.Exchange lets only the first caller through, even under concurrent
            // calls, so the handler is never subscribed twice.
            if (Interlocked.Exchange(ref isAttached, 1) == 1)
            {
                return;
            }

            AppDomain.CurrentDomain.AssemblyResolve += ResolveAssembly;
        }
    }
}
