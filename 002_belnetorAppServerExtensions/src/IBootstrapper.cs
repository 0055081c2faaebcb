/*
 * Contract for modules that add their registrations to an Autofac container builder.
 */
using Autofac;

namespace belnetor.App.Server.Extensions
{
    public interface IBootstrapper
    {
        void Build(ContainerBuilder builder);
    }
}
