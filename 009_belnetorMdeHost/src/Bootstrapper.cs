/*
 * Registers the activity publisher and the hub-context holder as single instances in Autofac, so
 * every resolution shares one publisher and one stored client set.
 */
using belnetor.App.Server.Extensions;
using Autofac;

namespace belnetor.Mde.Host
{
  public class Bootstrapper : IBootstrapper
  {
    public void Build(ContainerBuilder builder)
    {
      builder.RegisterType<MdeActivityPublisher>().SingleInstance();
      builder.RegisterType<MdeActivityContextHolder>().SingleInstance();
    }
  }
}
