/*
 * AsOmni and FromOmni of the warehouse Api (moved out of Api.cs unchanged): statements to and from
 * the shared syntax tree through one FabricWarehouseTransformer per call. Kept in its own file so
 * the rest of the Api builds while the transformer does not yet.
 */
using System.Collections.Generic;
using Parser.TSQL.Base.Ast;
using Omni = Parser.Omni.Ast;

namespace Parser.TSQL.FabricWarehouse
{
    public static partial class Api
    {
        public static IReadOnlyList<Omni.Ast.Statement> AsOmni(IEnumerable<Base.Ast.Statement> statements)
        {
            FabricWarehouseTransformer transformer = new();
            List<Omni.Ast.Statement> ret = new();
            foreach (Base.Ast.Statement s in statements)
            {
                // Statements that convert to null are dropped, so the result can be shorter than
                // the input.
                Omni.Ast.Statement? converted = transformer.ConvertToOmniStatement(s);
                if (converted is not null)
                {
                    ret.Add(converted);
                }
            }

            return ret;
        }

        public static TranslationResult FromOmni(IEnumerable<Omni.Ast.Statement?> omniStatements)
        {
            FabricWarehouseTransformer transformer = new();
            List<Base.Ast.Statement> ret = new();
            foreach (Omni.Ast.Statement? s in omniStatements)
            {
                // One shared-tree statement may expand to several statements of this dialect,
                // hence AddRange; null entries are still passed to the transformer.
                ret.AddRange(transformer.ConvertStatements(s));
            }

            return TranslationResult.Build(ret);
        }
    }
}
