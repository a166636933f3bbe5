/*
 * Performs remote file operations through an XFsAgent built over the given XAgent, describing
 * remote items as RFileInfo. The create, remove and move methods share one pattern: call the API,
 * pass the response status to G.Verify, record the success with Ctx.CreateRecord and log it. An
 * XError raised anywhere in that sequence is caught and turned into an XResult by XResult.Parse,
 * so these callers receive a status instead of an exception. GetInfo and Select have no such
 * handler, so their verification failures reach the caller. Listing fetches remote children and
 * filters them with the context's FilterRfi.
 */
using System;
using System.Collections.Generic;
using Nano.Xapi.Netdisk;
using Nano.Xapi.Netdisk.Protocal;
using Nano.Xapi.Netdisk.Model;
using Nano.Ext;
using Nano.Ext.Exts;
using Nano.Ext.IO;
using Sync.Common;
using Sync.Models;
using Nano.Ext.Logs;
using Nano.Ext.Error;

namespace Sync.Engines.Impls
{
    class SyncRfs : IRfs
    {
        public SyncContext Ctx { get; private set; }
        public XFsAgent Api { get; private set; }
     
        public SyncRfs(SyncContext ctx, XAgent api)
        {
            Ctx = ctx;
            Api = new XFsAgent(api);
        }

        public RFileInfo GetInfo(XUri uri)
        {
            var rsp = Api.InfoByPath(uri);

            var stat = rsp.Stat;
            // The API's not-found status is renamed to LERR_RFS_FILE_NOT_FOUND before
            // verification, so callers see the local code.
            if (stat == "ERR_FILE_NOT_FOUND") stat = "LERR_RFS_FILE_NOT_FOUND";

            Log.d("[Rfs.GetInfo] {0}", uri.ToString());

            G.Verify(stat, rsp.Message);

            return RFileInfo.From(uri, rsp.Item);
        }

        public XResult CreateDirectory(XUri uri, out RFileInfo rfi, LFileInfo lfi)
        {
            try
            {
                // A second InfoByPath call fetches the new directory's details; rfi is null on any
                // failure, so callers must check the result before reading it.
                var mkdirRsp = Api.MkdirByPath(uri);

                G.Verify(mkdirRsp.Stat, mkdirRsp.Message);

                // get remote info
                var infoRsp = Api.InfoByPath(uri);

                G.Verify(infoRsp.Stat, infoRsp.Message);

                rfi = RFileInfo.From(uri, infoRsp.Item);

                // The record is written only after both the mkdir and the info call succeed.
                Ctx.CreateRecord(uri, OpType.UpRDirectoryCreated, XResult.OK);

                Log.d("[Rfs.CreateDirectory] {0}", uri);

                return XResult.OK;
            }
            catch (XError e)
            {
                rfi = null;

                var ret = XResult.Parse(e);

                Log.e(e, "[Rfs.CreateDirectory] {0}", uri);

                return ret;
            }
        }

        public XResult RemoveDirectory(XUri uri)
        {
            try
            {
                var rmRsp = Api.RmByPath(uri);

                G.Verify(rmRsp.Stat, rmRsp.Message);

                Ctx.CreateRecord(uri, OpType.UpRDirectoryDeleted, XResult.OK);

                Log.d("[Rfs.RemoveDirectory] {0}", uri);

                return XResult.OK;
            }
            catch (XError e)
            {
                var ret = XResult.Parse(e);

                Log.e(e, "[Rfs.RemoveDirectory] Failed: {0}", uri);

                return ret;
            }
        }

        public XResult RemoveFile(XUri uri)
        {
            try
            {
                var rmRsp = Api.RmByPath(uri);

                G.Verify(rmRsp.Stat, rmRsp.Message);

                Ctx.CreateRecord(uri, OpType.UpRFileDeleted, XResult.OK);

                Log.d("[Rfs.RemoveFile] {0}", uri);

                return XResult.OK;
            }
            catch (XError e)
            {
                var ret = XResult.Parse(e);

                Log.e(e, "[Rfs.RemoveFile] Failed: {0}", uri);

                return ret;
            }
        }

        public XResult MoveFileTo(XUri src, out RFileInfo rfi, XUri dst)
        {
            try
            {
                // rfi comes from GetInfo on dst, and because that call sits inside this try, its
                // failures are also turned into a result here.
                var rename = Api.RenameByPath(src, dst, false);

                G.Verify(rename.Stat, rename.Message);

                rfi = GetInfo(dst);

                // The record is keyed by the source uri, with the destination passed as dstUri.
                Ctx.CreateRecord(src, OpType.UpRFileMoveTo, XResult.OK, dstUri: dst);

                Log.d("[Rfs.MoveFileTo] {0} => {1}", src, dst);

                return XResult.OK;
            }
            catch (XError e)
            {
                rfi = null;

                var ret = XResult.Parse(e);

                Log.e(e, "[Rfs.MoveFileTo] Failed: {0} => {1}", src, dst);

                return ret;
            }
        }

        /// <summary>
        /// Runs as an iterator, so the list request and any verification failure happen only when
        /// enumeration starts; a missing directory is reported as LERR_LTR_INVALIED_DIRECTORY.
        /// </summary>
        public IEnumerable<RFileInfo> Select(RFileInfo rfi, Predicate<RFileInfo> pre)
        {
            // list children...
            var uri = rfi.Uri;

            var list = new List<RFileInfo>();

            var rsp = Api.ListByPath(uri);

            if (rsp.Stat == "ERR_FILE_NOT_FOUND")
                G.Verify("LERR_LTR_INVALIED_DIRECTORY", rsp.Message);

            G.Verify(rsp.Stat, rsp.Message);

            foreach (var item in rsp.Items)
            {
                // Each child's uri is built from the parent uri and the item's name through
                // uri.Full.
                var curUir = uri.Full(item.Name);
                var curRfi = RFileInfo.From(curUir, item);

                // filter?
                if (pre != null && !pre(curRfi))
                    continue;

                yield return curRfi;
            }
        }

        public IEnumerable<RFileInfo> List(RFileInfo rfi)
        {
            // Applies the context's FilterRfi, so remote entries rejected by that filter never
            // reach callers of List.
            return Select(rfi, Ctx.FilterRfi);
        }
    }
}
