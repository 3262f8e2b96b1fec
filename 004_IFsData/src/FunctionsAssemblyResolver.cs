using System.Reflection;

namespace IFs.Data
{
    // Resolves failed assembly loads by retrying with the simple assembly name,
    // so that whichever version is available is used.
    internal class FunctionsAssemblyResolver
    {
        /// <summary>
        /// Call this once; each call adds the handler again.
        /// </summary>
        public static void RedirectAssembly()
        {
            AppDomain.CurrentDomain.AssemblyResolve += CurrentDomain_AssemblyResolve;
        }

        private static Assembly? CurrentDomain_AssemblyResolve(object? sender, ResolveEventArgs args)
        {
            AssemblyName name = new(args.Name);
            Assembly? result = null;
            // The handler unsubscribes itself during the load, so a failing Assembly.Load cannot
            // re-enter it.
            AppDomain.CurrentDomain.AssemblyResolve -= CurrentDomain_AssemblyResolve;
            try { result = Assembly.Load(name.Name!); } 
            catch (Exception) { }
            AppDomain.CurrentDomain.AssemblyResolve += CurrentDomain_AssemblyResolve;
            return result;
        }
    }
}
