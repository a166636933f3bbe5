/*
 * Holds one server-listed file's name and its last-modified timestamp.
 */
using System;

namespace Evriza
{
    class EvrizaFile
    {
        public string Filename { get; set; }
        public DateTime LastTime { get; set; }
    }
}
