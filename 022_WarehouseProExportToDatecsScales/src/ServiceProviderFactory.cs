using Telbebex.Data;
using System;
using System.Windows.Forms;
using Microsoft.Extensions.DependencyInjection;
using TelbebexUtilityCenter.Managers.Wrappers;

namespace WarehouseProExportToDatecsScales
{
    internal static class ServiceProviderFactory
    {
        public static IServiceCollection ServiceCollection { get; set; }
        private static IServiceProvider _serviceProvider;
        private static IServiceCollection _builtFrom;
        /// <summary>
        /// The provider is built once from ServiceCollection and reused until ServiceCollection changes. CreateServiceProvider must run
        /// before the first GetService call, or ServiceCollection is still null.
        /// </summary>
        private static IServiceProvider ServiceProvider
        {
            get
            {
                if (_serviceProvider == null || !ReferenceEquals(_builtFrom, ServiceCollection))
                {
                    _serviceProvider = ServiceCollection.BuildServiceProvider();
                    _builtFrom = ServiceCollection;
                }
                return _serviceProvider;
            }
        }
        public static void CreateServiceProvider(IServiceCollection serviceCollection)
        {
           ServiceCollection = serviceCollection;
        }

        /// <summary>
        /// The cast is unchecked and can return null when no registration for T exists.
        /// </summary>
        public static T GetService<T>() where T : class
        {
            return (T)ServiceProvider.GetService(typeof(T));
        }
    }
}
