using System;
using Microsoft.Extensions.DependencyInjection;

namespace WooCommerceDataExchange.Startup
{
    /// <summary>
    /// Builds the provider of a server's services (log, translations, state); GetService reads
    /// from the one built last, so a server takes its services right after building it.
    /// </summary>
    internal static class ServiceProviderFactory
    {
        public static IServiceProvider ServiceProvider { get; private set; }

        public static IServiceProvider CreateServiceProvider(IServiceCollection serviceCollection)
        {
            ServiceProvider = serviceCollection.BuildServiceProvider();
            return ServiceProvider;
        }

        /// <summary>Returns null when T is not registered.</summary>
        public static T GetService<T>() where T : class
        {
            return (T)ServiceProvider.GetService(typeof(T));
        }
    }
}
