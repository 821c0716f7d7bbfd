/*
 * Runs the two scheduled jobs, export and import, and wraps both in the same pattern. Each logs a
 * translated start message, switches the server into the Task state and does its work through a
 * freshly built manager. On any exception it logs a translated failure plus the exception instead
 * of rethrowing. The finally block returns the state to Standby whether the work succeeded or
 * failed. The constructor registers the translation keys before either job can run, and both jobs
 * pass the configured country as a two-letter code.
 */
using EldaZo.Application.Managers;
using static Telbebex.Common.CommonModule;
using System;

namespace EldaZo.Application
{
    using TelbebexUtilityCenter;
    using TelbebexUtilityCenter.Managers.Wrappers;

    class Program
    {
        /// <summary>
        /// These injected services are passed on to each manager the jobs create.
        /// </summary>
        private readonly DeviceServer _deviceServer;
        private readonly IServerLogManager _serverLogManager;
        private readonly ITranslateManager _translateManager;
        private readonly IActiveStateManager _activeStateManager;

        public Program(DeviceServer deviceServer, IServerLogManager serverLogManager, ITranslateManager translateManager, IActiveStateManager activeStateManager)
        {
            _deviceServer = deviceServer;
            _serverLogManager = serverLogManager;
            _translateManager = translateManager;
            _activeStateManager = activeStateManager;

            // Must run before the jobs, because they look up Start and Failed by key. Since it
            // sits in the constructor, every new Program instance repeats the registration.
            AddTranslateMessages();
        }

        public void ExportToValrolia()
        {
            _serverLogManager.WindowsNotificationWithAdvancedLog(_translateManager.GetTranslate("Start"));
            // Set before the try so that the finally block can always restore Standby, even if
            // building the manager throws.
            _activeStateManager.ChangeActiveState(ServerActiveState.Task);

            try
            {
                // Built per run, so no manager state carries over from one export to the next.
                var exportManager = new ExportManager(_deviceServer, _serverLogManager, _translateManager, GetCountryAbbreviation(GlobalData.WHPro.config.Country));
                exportManager.ProcessExport();
            }
            catch (Exception e)
            {
                // Exceptions stop here and the caller sees a normal return. The only trace of a
                // failure is this notification and the written exception.
                _serverLogManager.WindowsNotificationWithColorLog(TelbebexUtilityCenter.Managers.MessageType.E, _translateManager.GetTranslate("Failed"));
                _serverLogManager.WriteException(e);
            }
            finally
            {
                // Runs on success and on failure alike, so a failed job never leaves the server in
                // the Task state.
                _activeStateManager.ChangeActiveState(ServerActiveState.Standby);
            }
        }

        public void ImportInWarehousePro()
        {
            _serverLogManager.WindowsNotificationWithAdvancedLog(_translateManager.GetTranslate("Start"));
            _activeStateManager.ChangeActiveState(ServerActiveState.Task);

            try
            {
                var importManager = new ImportManager(_deviceServer, _serverLogManager, _translateManager, GetCountryAbbreviation(GlobalData.WHPro.config.Country));
                // Called before ProcessImportInvoices, in this order, on the same manager
                // instance.
                importManager.PrepareDictionary();
                importManager.ProcessImportInvoices();
            }
            catch (Exception e)
            {
                _serverLogManager.WindowsNotificationWithColorLog(TelbebexUtilityCenter.Managers.MessageType.E, _translateManager.GetTranslate("Failed"));
                _serverLogManager.WriteException(e);
            }
            finally
            {
                _activeStateManager.ChangeActiveState(ServerActiveState.Standby);
            }
        }

        /// <summary>
        /// Maps the configured country to the code the managers receive. Only BG, RU and RO are
        /// told apart; any other country falls back to BG.
        /// </summary>
        private string GetCountryAbbreviation(TCountry country)
        {
            switch (country)
            {
                case TCountry.BG: return "BG";
                case TCountry.RU: return "RU";
                case TCountry.RO: return "RO";
                default: return "BG";
            }
        }

        /// <summary>
        /// Each call registers a key with its texts, English first. Start and Failed supply three
        /// texts, while the other keys supply five, with the last two repeating the English
        /// wording.
        /// </summary>
        private void AddTranslateMessages()
        {
            _translateManager.AddTranslate("Start", "Start synchronization", "Начало на синхронизацията", "Старт синхронизации");
            _translateManager.AddTranslate("Failed", "Operation failed!", "Неуспешен експорт!", "Неуспешный экспорт!");
            _translateManager.AddTranslate("strError", "Error", "Грешка", "Ошибка", "Error", "Error");
            _translateManager.AddTranslate("strUnknownError", "Unknown error!", "Неопределена грешка!", "Неопределенная ошибка!", "Unknown error!", "Unknown error!");
            _translateManager.AddTranslate("strErrorDuringExport", "Error during export!", "Грешка по време на експорта!", "Ошибка во время экспорта!", "Error during export!", "Error during export!");
            _translateManager.AddTranslate("strNoDataToExport", "No data to export!", "Няма данни за експорта!", "Нет данных для экспорта", "No data to export!", "No data to export!");
			_translateManager.AddTranslate("strExportSalesByGroups", "Export sales by groups", "Експорт на продажби по групи", "Экспорт продаж по группам", "Export sales by groups", "Export sales by groups");
			_translateManager.AddTranslate("strExportSalesByDates", "Export sales by dates", "Експорт на продажби по дати", "Экспорт продаж по датам", "Export sales by dates", "Export sales by dates");
			_translateManager.AddTranslate("strExportSalesByPaymentTypes", "Export sales by payment types", "Експорт на продажби по типове плащания", "Экспорт продаж по типам оплат", "Export sales by payment types", "Export sales by payment types");
			_translateManager.AddTranslate("strExportSalesByQuarter", "Export sales by quarter", "Експорт на продажби за тримесечие", "Экспорт продаж за квартал", "Export sales by quarter", "Export sales by quarter");
			_translateManager.AddTranslate("strExportSalesByQuarterSkipped", "Export sales by quarter was skipped because the period has not occurred", "Експорт на тримесечието е пропуснат, защото периодът не е настъпил", "Экспорт продаж за квартал пропущен так как период не наступил", "Export sales by quarter was skipped because the period has not occurred", "Export sales by quarter was skipped because the period has not occurred");
			// Holds two placeholders, so callers format it with two arguments; for example 5 and
			// 20 give Records: 5/20.
			_translateManager.AddTranslate("strRecords", "Records: {0}/{1}", "Брой записи: {0}/{1}", "Записей: {0}/{1}", "Records: {0}/{1}", "Records: {0}/{1}");
			_translateManager.AddTranslate("strExportArticles", "Export of articles", "Експорт на стоки", "Экспорт товаров", "Export of articles", "Export of articles");
			_translateManager.AddTranslate("strSuccessfulExport", "Successful export", "Успешен експорт", "Успешный экспорт", "Successful export", "Successful export");
            _translateManager.AddTranslate("strErrorDuringImportCatalog", "Error during importing catalog", "Възникнала е грешка при импорта на каталога", "Возникла ошибка при импорте каталога", "Error during importing catalog", "Error during importing catalog");
            _translateManager.AddTranslate("strErrorDuringImportInvoices", "Error during importing invoices", "Възникнала е грешка при импорта на фактури", "Error during importing invoices", "Error during importing invoices", "Error during importing invoices");
            _translateManager.AddTranslate("strErrorDuringMappingItem", "Error during mapping items", "Възникнала е грешка при съпоставяне на стоки", "Ошибка при сопоставлении товаров", "Error during mapping items", "Error during mapping items");
            _translateManager.AddTranslate("strErrorDuringConfirmationOfInvoice", "Error during confirmation of Invoice", "Възникнала е грешка при потвърждение на получаване на фактурата", "Возникла ошибка при подтверждении полученной фактуры", "Error during confirmation of Invoice", "Error during confirmation of Invoice");
            _translateManager.AddTranslate("strSuccessfulImportOfInvoice", "Successful import of Invoice", "Успешен импорт на фактурата", "Успешный импорт фактуры", "Successful import of Invoice", "Successful import of Invoice");
        }
    }
}
