/*
 * Keeps one static IServiceCollection, set through CreateServiceProvider, and resolves services
 * from it. GetService before CreateServiceProvider meets a null collection, and a later
 * CreateServiceProvider call replaces the collection for all callers.
 */
using Microsoft.Extensions.DependencyInjection;
using System;

namespace WarehouseProCRPTConnector
{
    internal static class ServiceProviderFactory
    {
        public static IServiceCollection ServiceCollection { get; set; }
        /// <summary>
        /// Builds a new provider from the current collection on every access, so each GetService
        /// call resolves from a fresh container.
        /// </summary>
        private static IServiceProvider ServiceProvider { get => ServiceCollection.BuildServiceProvider(); }

        public static void CreateServiceProvider(IServiceCollection serviceCollection)
        {
            ServiceCollection = serviceCollection;
        }

        public static T GetService<T>() where T : class
        {
            return (T)ServiceProvider.GetService(typeof(T));
        }
    }
}
