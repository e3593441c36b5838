/*
 * Keeps an ordered list of probing folders and loads a requested assembly from the first folder
 * whose tree holds a matching file. SetAdditionalDirectories must run before ResolveAssembly,
 * because the directory list is null until it does. The base directory is always probed first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.Loader;
using Util.Extensions;
using System.IO;
using System.Diagnostics;

namespace Util
{
    public static class AssemblyResolver
    {
        private static string[] directories;

        [DebuggerStepThrough]
        [Util.MethodBoundary.ExceptionHandling]
        public static void SetAdditionalDirectories(params string[] additionalDirectories)
        {
            string baseDirectory = AppContext.BaseDirectory;
            List<string> list = new List<string>
            {
                baseDirectory
            };
            // Blank entries are skipped. Path.Combine returns rooted paths unchanged, so absolute
            // folders pass through while relative ones are placed under the base directory.
            IEnumerable<string> enumerable = from g in additionalDirectories
                                             where g.HasContent()
                                             select Path.Combine(baseDirectory, g);
            list.AddRange(enumerable);
            // Distinct keeps the first occurrence of each folder, so the probing order stays
            // intact.
            AssemblyResolver.directories = list.Distinct<string>().ToArray<string>();
        }

        [DebuggerStepThrough]
        [Util.MethodBoundary.ExceptionHandling]
        public static Assembly ResolveAssembly(AssemblyLoadContext alc, AssemblyName assemblyName)
        {
            Assembly result = null;
            string[] array = AssemblyResolver.directories;
            // Folders are tried in order and the first hit wins. If nothing matches, the result is
            // null.
            for (int i = 0; i < array.Length; i++)
            {
                string path = AssemblyResolver.FindAssemblyFile(array[i], assemblyName.Name);
                if (path != null)
                {
                    result = alc.LoadFromAssemblyPath(path);
                    break;
                }
            }
            return result;
        }

        internal static string FindAssemblyFile(string directory, string assemblyName)
        {
            // A blank name or a missing folder returns null instead of letting the search throw.
            if (assemblyName.IsNullOrWhiteSpace() || !Directory.Exists(directory))
            {
                return null;
            }
            string result = null;
            // The search includes subfolders. GetFiles does not promise any order, so when several
            // files match, the one picked is whichever comes first.
            string[] files = Directory.GetFiles(directory, assemblyName + ha.bkk(-1262934070), SearchOption.AllDirectories);
            if (files.Length > 0)
            {
                result = files[0];
            }
            return result;
        }
    }
}
