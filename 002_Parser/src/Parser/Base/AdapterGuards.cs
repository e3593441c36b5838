/*
 * Turns an optional input into an array of zero or one item, calling the builder only when the
 * input is non-null; the nullable variant also drops a null builder result.
 */
using System;
using Parser.Base;
using Parser.Db2;
using Parser.Omni;
using Parser.Omni.Ast;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using Parser.Teradata.Ast;

namespace Parser.Base
{
    public static class AdapterGuards
    {
        public static T[] OneOrEmpty<TOmni, T>(TOmni omni, Func<TOmni, T> build) where TOmni : class where T : class
        {
            // A null result from build is kept here, giving a one-element array that holds null.
            return omni == null ? Array.Empty<T>() : new[] { build(omni) };
        }

        public static T[] OneOrEmptyNullable<TOmni, T>(TOmni omni, Func<TOmni, T> build) where TOmni : class where T : class
        {
            if (omni == null) return Array.Empty<T>();
            var node = build(omni);
            return node == null ? Array.Empty<T>() : new[] { node };
        }
    }
}
