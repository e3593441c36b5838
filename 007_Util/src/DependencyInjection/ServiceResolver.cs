/*
 * Holds one process-wide service provider, set by Configure, from which GetScope creates new
 * scopes.
 */
using Microsoft.Extensions.DependencyInjection;

namespace Util.DependencyInjection;

public class ServiceResolver
{
    internal static IServiceProvider? ServiceProvider;

    public static void Configure(IServiceProvider serviceProvider)
    {
        ServiceProvider = serviceProvider;
    }

    /// <summary>
    /// Returns null when neither the argument nor Configure supplied a provider; the caller owns
    /// and disposes the returned scope.
    /// </summary>
    public static IServiceScope? GetScope(IServiceProvider? serviceProvider= null)
    {
        if (serviceProvider == null)
            serviceProvider = ServiceProvider;

        if (serviceProvider == null)
            return null;

        return serviceProvider.GetRequiredService<IServiceScopeFactory>().CreateScope();
    }
}
