/*
 * Gives one DeviceServer three managers in a single object. Log lines go to Logger with the server
 * as sender, notifications are written to the server's ServerMessage, captions live in the
 * server's table in GlobalData.GlobalTranslateManager, and the state is written to
 * ServerActiveState. AddWrapperServices registers that one object under all three interfaces, so
 * an AdvancedMode set through one reference holds for every caller.
 */
using System;
using Microsoft.Extensions.DependencyInjection;

namespace TelbebexUtilityCenter.Managers.Wrappers
{
    /// <summary>A server's log: lines of a kind, notifications (also its ServerMessage) and errors.</summary>
    public interface IServerLogManager
    {
        /// <summary>When set, the detailed (HTML area and advanced) lines are written too.</summary>
        bool AdvancedMode { get; set; }
        void WriteMessageWithColor(MessageType type, string text, bool advancedOnly = false);
        void WindowsNotificationWithColorLog(MessageType type, string text, bool advancedOnly = false);
        void WindowsNotificationWithAdvancedLog(string text);
        void WriteHtmlArea(MessageType type, string text, bool advancedOnly = true);
        void WriteHtmlArea(string text, bool advancedOnly = true);
        void WriteException(Exception exception, bool notify = false);
    }

    /// <summary>A server's captions in English, Bulgarian, Russian, Romanian and German.</summary>
    public interface ITranslateManager
    {
        void AddTranslate(string key, string en, string bg, string ru, string ro = null, string de = null);
        void AddDataToGlobalTranslateManager(string key, string en, string bg, string ru = null, string ro = null, string de = null);
        /// <summary>The key's caption, filled in with args where given.</summary>
        string GetTranslate(string key, params object[] args);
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

        public void WriteMessageWithColor(MessageType type, string text, bool advancedOnly = false)
        {
            // Ordinary lines are always logged; with advancedOnly true and AdvancedMode off,
            // nothing is written.
            if (!advancedOnly || AdvancedMode) Logger.RegisterMessage(server, type, text);
        }

        public void WindowsNotificationWithColorLog(MessageType type, string text, bool advancedOnly = false)
        {
            if (advancedOnly && !AdvancedMode) return;
            // A notification only replaces ServerMessage and is not logged; the text is prefixed
            // with the kind, e.g. Warning with "Disk full" gives "Warning: Disk full".
            server.ServerMessage = type + ": " + text;
        }

        public void WindowsNotificationWithAdvancedLog(string text)
        {
            // Sent as advanced-only, so it is dropped while AdvancedMode is off.
            WindowsNotificationWithColorLog(MessageType.Info, text, true);
        }

        public void WriteHtmlArea(MessageType type, string text, bool advancedOnly = true)
        {
            // HTML area text becomes an ordinary log line; its default advancedOnly of true keeps
            // it out of the log unless AdvancedMode is set.
            WriteMessageWithColor(type, text, advancedOnly);
        }

        public void WriteHtmlArea(string text, bool advancedOnly = true)
        {
            WriteHtmlArea(MessageType.Info, text, advancedOnly);
        }

        public void WriteException(Exception exception, bool notify = false)
        {
            // The notification carries only the exception's Message, while the log gets its full
            // ToString text with the stack trace.
            if (notify) server.ServerMessage = MessageType.Error + ": " + exception.Message;
            Logger.RegisterMessage(server, exception);
        }

        /// <summary>Registers a caption; a language without a text of its own falls back to English.</summary>
        public void AddTranslate(string key, string en, string bg, string ru, string ro = null, string de = null)
        {
            // The table is found by server.ToString(), so servers that give the same string share
            // captions.
            Translation table = GlobalData.GlobalTranslateManager[server.ToString()];
            // English and Bulgarian are always written, null included, replacing any earlier text
            // of the key.
            table.en[key] = en;
            table.bg[key] = bg;
            // A null Russian, Romanian or German text leaves that language's earlier entry for the
            // key unchanged.
            if (ru != null) table.ru[key] = ru;
            if (ro != null) table.ro[key] = ro;
            if (de != null) table.de[key] = de;
        }

        public void AddDataToGlobalTranslateManager(string key, string en, string bg, string ru = null, string ro = null, string de = null)
        {
            AddTranslate(key, en, bg, ru, ro, de);
        }

        public string GetTranslate(string key, params object[] args)
        {
            string text = GlobalData.GlobalTranslateManager[server.ToString()].Localize(key);
            // Without args the caption is returned as is, so braces in it need no escaping; with
            // args, "Sent {0} files" and 3 give "Sent 3 files".
            return args == null || args.Length == 0 ? text : string.Format(text, args);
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
            // The same instance is added under each interface, so resolving any of them gives this
            // object and its shared AdvancedMode.
            return services.AddSingleton<IServerLogManager>(wrappers).AddSingleton<ITranslateManager>(wrappers).AddSingleton<IActiveStateManager>(wrappers);
        }
    }
}
