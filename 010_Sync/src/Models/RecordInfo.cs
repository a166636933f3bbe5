/*
 * Plain record with a path, URI, destination URI, Op string, time, status, LV and RV.
 */
using Sync.Common;
using System;

namespace Sync.Models
{
    public class RecordInfo
    {
        public string Path;
        public XUri Uri;
        public XUri DestUri;
        public string Op;
        public long Time;
        public XResult Stat;
        public long LV;
        public long RV;
    }
}
