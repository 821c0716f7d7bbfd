using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

namespace TelbebexUtilityCenter
{
    /// <summary>
    /// The classes of COM drivers by ProgId or CLSID. There is no COM under Mono: as Visual Basic's
    /// CreateObject does for a ProgId, the class is the managed one that carries the ProgId (or the
    /// Guid) among the assemblies beside the program. Null when there is none, as for a ProgId that
    /// is not registered.
    /// </summary>
    public static class ComClasses
    {
        public static Type GetTypeFromProgID(string progID)
        {
            return Find(t => t.GetCustomAttributes(typeof(ProgIdAttribute), false).Cast<ProgIdAttribute>().Any(a => a.Value == progID));
        }

        public static Type GetTypeFromCLSID(Guid clsid)
        {
            return Find(t => t.IsDefined(typeof(GuidAttribute), false) && t.GUID == clsid);
        }

        private static Type Find(Func<Type, bool> match)
        {
            foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
            {
                Type[] types;
                try
                {
                    types = Assembly.LoadFrom(file).GetTypes();
                }
                catch (ReflectionTypeLoadException ex)
                {
                    types = ex.Types.Where(t => t != null).ToArray();
                }
                catch (BadImageFormatException)
                {
                    continue;
                }
                Type type = types.FirstOrDefault(t => t.IsClass && match(t));
                if (type != null)
                    return type;
            }
            return null;
        }
    }
}
