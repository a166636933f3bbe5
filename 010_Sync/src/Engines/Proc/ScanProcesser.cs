/*
 * Base for scan processors: holds the ScanContext and exposes its Lfs, Rfs, Ltr and Opq as
 * shortcuts.
 */
namespace Sync.Engines.Proc
{
    using Scan;

    class ScanProcesser
    {
        public ScanContext Ctx { get; }

        public ILfs Lfs => this.Ctx.Lfs;
        public IRfs Rfs => this.Ctx.Rfs;
        public ILtr Ltr => this.Ctx.Ltr;
        public IOpq Opq => this.Ctx.Opq;

        public ScanProcesser(ScanContext ctx)
        {
            this.Ctx = ctx;
        }
    }
}
