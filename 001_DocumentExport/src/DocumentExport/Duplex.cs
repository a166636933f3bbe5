/*
 * Three enums of named integer settings; in DuplexState and ExportMode some names share a number,
 * so those names compare equal.
 */
using System;
using System.Drawing.Printing;

namespace DocumentExport
{
    enum DuplexState
    {
        Unknown = -1,
        Enabled =  1,
        Disabled = 0,
        Auto = -1,
        Landscape = 1
    }

    enum CopyMode
    {
        Single = 1,
        Multiple = 2,
        None = 0
    }

    enum ExportMode
    {
        Default = 0,
        Fast = 1,
        Balanced = 2,
        High = 3,
        Custom = 4,
        fittopage = 0,
        actualsize = 1,
        custom = 2
    }
}
