/*
 * Seven browser styles; None is the zero value and so the default.
 */
using System;
using System.Collections.Generic;

namespace Pellelix.QIK.CLI.Runtime
{
    public enum BrowserStyle
    {
        None,
        Boolean,
        Computer,
        DateTime,
        File,
        Folder,
        List
    }
}
