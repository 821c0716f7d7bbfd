using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using TelbebexUtilityCenter.Managers;

namespace TelbebexUtilityCenter
{
    /// <summary>
    /// The program's servers: the server types found among the plug-in assemblies, the servers
    /// configured in the settings file, their settings, and their start and stop.
    /// </summary>
    public static class ServerHost
    {
        // DeviceServer properties that describe the server or its state, not its settings.
        private static readonly string[] NotSettings = { "ServerId", "ServerType", "ServerTypeID", "AssemblyVersion", "LicenseRequired", "ExtendedLicenseRequired", "WarehouseRequired", "Started", "Active", "ServerActiveState", "ServerMessage" };

        public static List<Type> ServerTypes { get; } = new List<Type>();
        public static List<DeviceServer> Servers { get; } = new List<DeviceServer>();

        private static IEnumerable<PropertyInfo> Settings =>
            typeof(DeviceServer).GetProperties().Where(p => p.CanRead && p.CanWrite && !NotSettings.Contains(p.Name)
                && (p.PropertyType.IsPrimitive || p.PropertyType.IsEnum || p.PropertyType == typeof(string) || p.PropertyType == typeof(DateTime)));

        /// <summary>Finds the server types in the assemblies of a folder.</summary>
        public static void FindServerTypes(string folder)
        {
            foreach (string file in Directory.GetFiles(folder, "*.dll"))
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
                ServerTypes.AddRange(types.Where(t => t.IsSubclassOf(typeof(DeviceServer)) && !t.IsAbstract && CanCreate(t) && !ServerTypes.Contains(t)));
            }
            // A server type that others derive from is their base, not a server of its own.
            ServerTypes.RemoveAll(t => ServerTypes.Any(other => other.IsSubclassOf(t)));
        }

        /// <summary>
        /// Whether a server of this type can be created here: a server whose fields need libraries
        /// this machine lacks (a WPF window under Mono) is left out, with a line in the log.
        /// </summary>
        private static bool CanCreate(Type type)
        {
            try
            {
                return type.GetConstructor(Type.EmptyTypes) != null;
            }
            catch (TypeLoadException ex)
            {
                Logger.RegisterMessage(type.FullName, "Server type can't be loaded here: " + ex.Message);
                return false;
            }
        }

        /// <summary>Finds the server types in the folder and creates the servers that the settings file holds.</summary>
        public static void LoadServers(string folder)
        {
            FindServerTypes(folder);
            foreach (ServerSectionConfig section in GlobalData.Config.Sections)
            {
                Type type = ServerTypes.FirstOrDefault(t => t.FullName == section.TypeName);
                if (type == null)
                    Logger.RegisterMessage(section.ServerId, "Server type not found: " + section.TypeName);
                else
                    Servers.Add(Create(type, section));
            }
        }

        /// <summary>Creates a server of this type with the settings of its section.</summary>
        private static DeviceServer Create(Type type, ServerSectionConfig section)
        {
            var server = (DeviceServer)Activator.CreateInstance(type);
            server.ServerId = section.ServerId;
            foreach (PropertyInfo setting in Settings)
            {
                string value;
                if (section.Values.TryGetValue(setting.Name, out value))
                    setting.SetValue(server, TypeDescriptor.GetConverter(setting.PropertyType).ConvertFromInvariantString(value));
            }
            server.Init();
            server.Initialize();
            return server;
        }

        /// <summary>Adds a server of this type to the settings file.</summary>
        public static DeviceServer AddServer(Type type)
        {
            int id = GlobalData.Config.Sections.Select(s => int.TryParse(s.ServerId, out int n) ? n : 0).DefaultIfEmpty(0).Max() + 1;
            var section = new ServerSectionConfig(id.ToString(), type.FullName);
            GlobalData.Config.Sections.Add(section);
            DeviceServer server = Create(type, section);
            Servers.Add(server);
            Save(server);
            return server;
        }

        /// <summary>Writes a server's settings to its section of the settings file.</summary>
        public static void Save(DeviceServer server)
        {
            ServerSectionConfig section = GlobalData.Config.GetSection(server.ServerId);
            foreach (PropertyInfo setting in Settings)
                section.Values[setting.Name] = TypeDescriptor.GetConverter(setting.PropertyType).ConvertToInvariantString(setting.GetValue(server));
            GlobalData.Config.Save();
        }

        public static void Start(DeviceServer server)
        {
            try
            {
                server.StartWorking();
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(server, ex);
            }
        }

        public static void Stop(DeviceServer server)
        {
            try
            {
                server.StopWorking();
            }
            catch (Exception ex)
            {
                Logger.RegisterMessage(server, ex);
            }
        }

        /// <summary>Starts the enabled servers that are set to start with the program.</summary>
        public static void StartAutoStartServers()
        {
            foreach (DeviceServer server in Servers.Where(s => s.AutoStart && s.Enabled).ToList())
                Start(server);
        }
    }
}
