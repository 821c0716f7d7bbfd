/*
 * Holds the service collection and hands out services from it. CreateServiceProvider must run
 * first, because GetService builds a provider from the stored collection on every call.
 */
using System;
using Microsoft.Extensions.DependencyInjection;

namespace EldaZo.Startup
{
    internal static class ServiceProviderFactory
    {
        public static IServiceCollection ServiceCollection { get; set; }

        /// <summary>
        /// Built anew on each access, so singletons are shared only within one build, not across
        /// GetService calls.
        /// </summary>
        private static IServiceProvider ServiceProvider => ServiceCollection.BuildServiceProvider();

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
