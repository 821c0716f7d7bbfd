/*
 * Holds a service collection set by CreateServiceProvider. Each GetService call builds a provider
 * from that collection and resolves the type, returning null when the type is not registered.
 */
using System;
using Microsoft.Extensions.DependencyInjection;

namespace WarehouseProExportToDatecsScales
{
	internal static class ServiceProviderFactory
	{
		public static IServiceCollection ServiceCollection { get; set; }

		private static IServiceProvider ServiceProvider => ServiceCollection.BuildServiceProvider();

		public static void CreateServiceProvider(IServiceCollection serviceCollection)
		{
			ServiceCollection = serviceCollection;
		}

		public static T GetService<T>()
		where T : class
		{
			return (T)ServiceProvider.GetService(typeof(T));
		}
	}
}
