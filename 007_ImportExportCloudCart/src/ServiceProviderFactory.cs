/*
 * Keeps one shared service collection and resolves services from it; CreateServiceProvider must
 * run before any GetService call.
 */
using System;
using Microsoft.Extensions.DependencyInjection;

namespace ImportExportCloudCart
{
    internal static class ServiceProviderFactory
    {
        public static IServiceCollection ServiceCollection { get; set; }

        /// <summary>
        /// Each access builds a new provider from the stored collection.
        /// </summary>
        private static IServiceProvider ServiceProvider => ServiceCollection.BuildServiceProvider();

        public static void CreateServiceProvider(IServiceCollection serviceCollection) => ServiceCollection = serviceCollection;

        /// <summary>
        /// Returns null for a type that was not registered.
        /// </summary>
        public static T GetService<T>() where T : class => (T)ServiceProvider.GetService(typeof(T));
    }
}
