// Stand-in for the REX framework's assembly resolver, written from the add-in's call: there are no
// REX assemblies to find here, so it resolves nothing.
using System;
using System.Reflection;

namespace Autodesk.REX.Framework
{
    public static class REXAssemblies
    {
        /// <summary>Gives null: no REX assembly folder exists, so the runtime's own failure stands.</summary>
        public static Assembly Resolve(object sender, ResolveEventArgs args, string version, Assembly assembly) => null;
    }
}
