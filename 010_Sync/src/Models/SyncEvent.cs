/*
 * Bundles a sync Id, event type, URI, path, status and a Nano.Json JNode as Data.
 */
using Nano.Json;
using Sync.Common;
using System;

namespace Sync.Models
{
    public class SyncEvent
    {
        public string SyncId;
        public JNode Data;
        public EventType Type;
        public XUri Uri;
        public string Path;
        public XResult Stat;
    }
}
