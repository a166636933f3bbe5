/*
 * Downloads one part of a Ufa item as a processer job. OnExecute reads the part record by Index
 * and works out which byte spans are still missing from the recorded ranges. It then asks the Ufa
 * API to fetch them from the part's first node, with this job as the delegate that receives data
 * and progress. Written bytes go through WritePart and progress through Process, both set by the
 * owner. The run's result is kept in Stat on exit.
 */
using Nano.Xapi.Netdisk;
using static Nano.Xapi.Netdisk.Api.XUfa;
using Nano.Xapi.Netdisk.Protocal;
using Sync.Common;
using Sync.Cores;
using Sync.Transport;
using Sync.Threadings;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Nano.Ext;
using Nano.Ext.Logs;
using Nano.Ext.Error;

namespace Sync.Transport.UFA
{
    public class UfaDownloadJob : Processer, IDownloadPartDelegate
    {
        public string CommitId;
        public UfaDownloadContext Ctx;
        public IUfaPartDownloader Downloader { get; set; }
        public PartWriteHandler WritePart;
        public ProgressHandler Process;
        public int Index;

        public XResult Stat;

        /// <summary>
        /// File-not-found and other IO errors are logged with the path and part index and rethrown
        /// as XError codes; any other exception is logged and rethrown unchanged.
        /// </summary>
        public int OnWritePart(int index, int pos, int length, byte[] buffer, int offset)
        {
            try
            {
                return WritePart(index, pos, length, buffer, offset);
            }
            catch (FileNotFoundException fe)
            {
                Log.e(fe, "OnWritePart {0}:{1}", Ctx.Path, Index);
                throw new XError("ERR_FILE_NOT_FOUND", fe.Message, null);                
            }
            catch (IOException ie)
            {
                Log.e(ie, "OnWritePart {0}:{1}", Ctx.Path, Index);
                throw new XError("LERR_IO_EXCEPTION", ie.Message, null);
            }
            catch (Exception e)
            {
                Log.e(e, "OnWritePart {0}:{1}", Ctx.Path, Index);
                throw;
            }
        }

        public void OnProgress(int index, int pos)
        {
            if (Process != null)
                Process(index, pos);
        }

        protected override XResult OnExecute()
        {
            int jobIndex = Index;

            var part = this.Ctx.GetPart(jobIndex);
            G.Verify(part.Index == jobIndex, "ERROR_INTERNAL_ERROR");

            // 8 * 1024 * 1024 = 8,388,608, passed as the block count argument of DownloadPart.
            int BlockCount = 8 * 1024 * 1024;
            string relayAddr = part.Nodes[0].Addr;
            string uid = part.Id;

            // Empty parts, and parts with nothing left to fetch, finish as OK without contacting
            // the node.
            if (part.Size == 0)
            {
                Log.ad("ufa.DownloadPart", "{0} Skip 0:{1}", uid, jobIndex);
                return XResult.OK;
            }

            var prs = MakePartRanges(part);
            if (Range.Total(prs) <= 0)
            {
                Log.ad("ufa.DownloadPart", "{0} Skip:{1}", uid, jobIndex);
                return XResult.OK;
            }

            var resp = CalviNor.ufa.DownloadPart(relayAddr, uid, jobIndex, part.Size,
                BlockCount, prs, this);
            G.Verify(resp.Stat, resp.Message);
            return XResult.OK;         
        }

        /// <summary>
        /// Starts from [0, Size) and removes every non-empty recorded range, e.g. Size 100 with
        /// [0,40) recorded leaves [40,100) to fetch.
        /// </summary>
        private List<Range> MakePartRanges(UfaDownloadContext.Part part)
        {
            int ptsize = part.Size;
            XRange dire = part.Ranges;

            XRange itrange = new XRange();
            itrange.Add(0, ptsize);
            foreach (var _it in dire.Items)
            {
                if (_it.From < _it.To)
                    itrange.Remove(_it.From, _it.To);
            }

            List < Range > prs = itrange.Items.ToList(x => new Range(x.From, x.To));
            return prs;
        }

        public UfaDownloadJob(IProcessBox box) :
            base(box)
        {
        }

        protected override void OnExit(XResult ret)
        {
            this.Stat = ret;
        }

        /// <summary>
        /// Aborts the current part downloader, if any, and drops the reference.
        /// </summary>
        protected override void OnAbort()
        {
            if (Downloader != null)
            {
                this.Downloader.Abort();
                this.Downloader = null;
            }
        }
    }
}
