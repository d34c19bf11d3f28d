/*
 * Combinable flags; Normal is 1, so a zero value names no flag.
 */
using System;

namespace Pellelix.QIK.CLI.Runtime
{
    [Flags]
    public enum InputAttributes
    {
        Normal = 1,
        Encrypted = 2,
        Optional = 4
    }
}
