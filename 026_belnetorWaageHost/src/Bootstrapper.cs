/*
 * Registers the context holder and status publisher as Autofac singletons, so every resolution
 * shares one instance of each.
 */
using belnetor.App.Server.Extensions;
using Autofac;

namespace belnetor.Waage.Host {
    public class Bootstrapper : IBootstrapper {
        public void Build(ContainerBuilder builder) {
            builder.RegisterType<WaageContextHolder>().SingleInstance();
            builder.RegisterType<WaageStatusPublisher>().SingleInstance();
        }
    }
}
