/*
 * Shared base for the scanned-palette jobs. AquireSemaphore takes the named multi-user semaphore
 * and throws OfficeLineException if it cannot be obtained, so a run without the lock does no
 * processing.
 */
using Sagede.Core.MultiUser;
using Sagede.OfficeLine.Engine;

namespace belnetor.Sage100.Wawi.RENROZO.Paletten.Jobs
{
    public abstract class VerarbeitenJobBase : Sage100.Integration.PrepareExecuteProcessBase 
    {
        public const string SemaNamePalettenVerarbeiten = "gescannte Paletten verarbeiten";
        protected VerarbeitenJobBase(Mandant man) : base(man) { }

        public virtual Semaphore AquireSemaphore()
        {
            var sema = Mandant.MultiUserServiceMain.AquireSemaphore(SemaNamePalettenVerarbeiten, "", SemaphoreLockMode.Instant);
            if (sema.Failed)
                throw new Sagede.OfficeLine.Shared.OfficeLineException($"Semaphore failed {SemaNamePalettenVerarbeiten}");
            return sema;
        }
    }
}
