/*
 * Declares five column identifiers, numbered 0 to 4 in declaration order.
 */
using System;

namespace Renroria.ScriptBuilder.Generator
{
    public enum ColumnsId
    {
        Image,
        Index,
        Method,
        Page, 
        ReturnValue
    }
}
