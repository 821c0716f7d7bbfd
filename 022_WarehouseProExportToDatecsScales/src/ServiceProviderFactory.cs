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
        /// <summary>
        /// Each read builds a new provider from ServiceCollection. CreateServiceProvider must run
        /// before the first GetService call, or ServiceCollection is still null.
        /// </summary>
        private static IServiceProvider ServiceProvider
        {
            get
            {
                return ServiceCollection.BuildServiceProvider();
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
