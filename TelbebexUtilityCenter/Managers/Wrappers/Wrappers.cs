using System;
using Microsoft.Extensions.DependencyInjection;

namespace TelbebexUtilityCenter.Managers.Wrappers
{
    /// <summary>A server's log: lines of a kind, notifications (also its ServerMessage) and errors.</summary>
    public interface IServerLogManager
    {
        /// <summary>When set, the detailed (HTML area and advanced) lines are written too.</summary>
        bool AdvancedMode { get; set; }
        void WriteMessageWithColor(MessageType type, string text);
        void WindowsNotificationWithColorLog(MessageType type, string text, bool advancedOnly = false);
        void WindowsNotificationWithAdvancedLog(string text);
        void WriteHtmlArea(MessageType type, string text, bool advancedOnly = true);
        void WriteHtmlArea(string text, bool advancedOnly = true);
        void WriteException(Exception exception, bool notify = false);
    }

    /// <summary>A server's captions in English, Bulgarian, Russian, Romanian and German.</summary>
    public interface ITranslateManager
    {
        void AddTranslate(string key, string en, string bg, string ru, string ro, string de);
        void AddDataToGlobalTranslateManager(string key, string en, string bg, string ru, string ro, string de);
        string GetTranslate(string key);
    }

    /// <summary>Sets the state a server shows.</summary>
    public interface IActiveStateManager
    {
        void ChangeActiveState(ServerActiveState state);
    }

    /// <summary>The three managers of one server, over the program's log, translations and list.</summary>
    public class ServerWrappers : IServerLogManager, ITranslateManager, IActiveStateManager
    {
        private readonly DeviceServer server;

        public ServerWrappers(DeviceServer server)
        {
            this.server = server;
        }

        public bool AdvancedMode { get; set; }

        public void WriteMessageWithColor(MessageType type, string text)
        {
            Logger.RegisterMessage(server, type + ": " + text);
        }

        public void WindowsNotificationWithColorLog(MessageType type, string text, bool advancedOnly = false)
        {
            if (advancedOnly && !AdvancedMode) return;
            server.ServerMessage = type + ": " + text;
        }

        public void WindowsNotificationWithAdvancedLog(string text)
        {
            WindowsNotificationWithColorLog(MessageType.Info, text, true);
        }

        public void WriteHtmlArea(MessageType type, string text, bool advancedOnly = true)
        {
            if (!advancedOnly || AdvancedMode) WriteMessageWithColor(type, text);
        }

        public void WriteHtmlArea(string text, bool advancedOnly = true)
        {
            WriteHtmlArea(MessageType.Info, text, advancedOnly);
        }

        public void WriteException(Exception exception, bool notify = false)
        {
            if (notify) server.ServerMessage = MessageType.Error + ": " + exception.Message;
            Logger.RegisterMessage(server, exception);
        }

        public void AddTranslate(string key, string en, string bg, string ru, string ro, string de)
        {
            Translation table = GlobalData.GlobalTranslateManager[server.ToString()];
            table.en[key] = en;
            table.bg[key] = bg;
            table.ru[key] = ru;
            table.ro[key] = ro;
            table.de[key] = de;
        }

        public void AddDataToGlobalTranslateManager(string key, string en, string bg, string ru, string ro, string de)
        {
            AddTranslate(key, en, bg, ru, ro, de);
        }

        public string GetTranslate(string key)
        {
            return GlobalData.GlobalTranslateManager[server.ToString()].Localize(key);
        }

        public void ChangeActiveState(ServerActiveState state)
        {
            server.ServerActiveState = state;
        }
    }

    public static class WrapperServicesExtensions
    {
        /// <summary>Registers a server's log, translation and state managers.</summary>
        public static IServiceCollection AddWrapperServices(this IServiceCollection services, DeviceServer server)
        {
            var wrappers = new ServerWrappers(server);
            return services.AddSingleton<IServerLogManager>(wrappers).AddSingleton<ITranslateManager>(wrappers).AddSingleton<IActiveStateManager>(wrappers);
        }
    }
}
