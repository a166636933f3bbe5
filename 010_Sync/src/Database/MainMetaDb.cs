/*
 * Loads sync policy settings from a JSON object into a SyncConfig, and serializes a SyncConfig
 * back to JSON. FromJson fills an existing config in place, key by key, so the values already in
 * cfg act as defaults for anything the JSON does not supply as an integer.
 */
using Sync.Cores;
using Sync.Engines;
using Sync.Models;
using Sync.Database;
using Sync.Common;

using Nano.Json;

namespace Sync.Database
{
    public static class MainMetaDb
    {
        /// <summary>
        /// Each key is read the same way: the field changes only when the node read for that key is
        /// an integer, and a string or any other non-integer node leaves the field as it was. For
        /// example, {"Up_FileMerge": 2, "Down_FileMerge": "x"} sets Up_FileMerge to 2 and keeps
        /// cfg's old Down_FileMerge. The same cfg instance is returned.
        /// </summary>
        public static SyncConfig FromJson(JNode json, SyncConfig cfg)
        {
            JNode jn = json["Up_FileMerge"];
            if (jn.IsInteger) cfg.Up_FileMerge = (int)jn;
            jn = json["Up_FileDelete"];
            if (jn.IsInteger) cfg.Up_FileDelete = (int)jn;
            jn = json["Up_FileDeleteConflict"];
            if (jn.IsInteger) cfg.Up_FileDeleteConflict = (int)jn;
            jn = json["Up_FileConflict"];
            if (jn.IsInteger) cfg.Up_FileConflict = (int)jn;
            jn = json["Up_DirectoryConflict"];
            if (jn.IsInteger) cfg.Up_DirectoryConflict = (int)jn;
            jn = json["Up_DirectoryDelete"];
            if (jn.IsInteger) cfg.Up_DirectoryDelete = (int)jn;
            jn = json["Up_DirectoryDeleteConflict"];
            if (jn.IsInteger) cfg.Up_DirectoryDeleteConflict = (int)jn;
            jn = json["Down_FileConflict"];
            if (jn.IsInteger) cfg.Down_FileConflict = (int)jn;
            jn = json["Down_DirectoryConflict"];
            if (jn.IsInteger) cfg.Down_DirectoryConflict = (int)jn;
            jn = json["Down_FileMerge"];
            if (jn.IsInteger) cfg.Down_FileMerge = (int)jn;
            jn = json["Down_FileDelete"];
            if (jn.IsInteger) cfg.Down_FileDelete = (int)jn;
            jn = json["Down_FileDeleteConflict"];
            if (jn.IsInteger) cfg.Down_FileDeleteConflict = (int)jn;
            jn = json["Down_DirectoryDelete"];
            if (jn.IsInteger) cfg.Down_DirectoryDelete = (int)jn;
            jn = json["Down_DirectoryDeleteConflict"];
            if (jn.IsInteger) cfg.Down_DirectoryDeleteConflict = (int)jn;
            jn = json["Both_FileConflict"];
            if (jn.IsInteger) cfg.Both_FileConflict = (int)jn;
            jn = json["Both_DirectoryConflict"];
            if (jn.IsInteger) cfg.Both_DirectoryConflict = (int)jn;
            jn = json["Both_DirectoryDelete"];
            if (jn.IsInteger) cfg.Both_DirectoryDelete = (int)jn;
            jn = json["Both_DirectoryDeleteConflict"];
            if (jn.IsInteger) cfg.Both_DirectoryDeleteConflict = (int)jn;
            jn = json["Both_FileMerge"];
            if (jn.IsInteger) cfg.Both_FileMerge = (int)jn;
            jn = json["Both_FileDelete"];
            if (jn.IsInteger) cfg.Both_FileDelete = (int)jn;
            jn = json["Both_FileDeleteConflict"];
            if (jn.IsInteger) cfg.Both_FileDeleteConflict = (int)jn;
            jn = json["TryTimes_Backup_LFI"];
            if (jn.IsInteger) cfg.TryTimes_Backup_LFI = (int)jn;
            return cfg;
        }
        /// <summary>
        /// Serializes the whole config object with JNode.Create. This is an extension method,
        /// unlike FromJson, which takes the JSON first.
        /// </summary>
        public static JNode ToJson(this SyncConfig cfg)
        {
            return JNode.Create(cfg);
        }
    }
}
