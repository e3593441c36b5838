/*
 * Fixed table of function translations, each entry holding a source name, a
 * FunctionTranslationStrategy and a third resolved string. Every string comes from StringResolver
 * by numeric id and is resolved once, when the class's static field is initialized, before the
 * table is first read. Entries are grouped by strategy in this order: 25 Rename, 8 Structural, 6
 * Custom and 7 UnsupportedFAB008, for 46 in all. A new entry needs a matching resolver id for each
 * string, and its position decides where it falls in enumeration and index access.
 */
using System.Collections.Generic;
using Parser.TSQL.Base.Ast;

/// <summary>
/// Declared static, so it is never instantiated and every reader shares one table; the class
/// contains no lookup logic of its own.
/// </summary>
internal static class FunctionTranslationTable
{
   /// <summary>
   /// Exposed as IReadOnlyList over an array, so this type offers no way to add or remove entries,
   /// and the order below is kept. Source ids -322561355, -322561341 and -322561520 each appear
   /// twice, first as Structural and later as UnsupportedFAB008, so a search that stops at the
   /// first match finds the Structural entry. Targets are often shared: -322561810 by three Rename
   /// entries, -322560010 by four UnsupportedFAB008 entries, and -322561564, -322561787,
   /// -322561641, -322561861, -322561985 and -322561010 by two each.
   /// </summary>
   internal static readonly IReadOnlyList<FunctionTranslation> Translations = new FunctionTranslation[]
   {
      new FunctionTranslation(StringResolver.GetString(-322558377), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322558392)),
      new FunctionTranslation(StringResolver.GetString(-322546670), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322546681)),
      new FunctionTranslation(StringResolver.GetString(-322558344), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322558353)),
      new FunctionTranslation(StringResolver.GetString(-322558367), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561641)),
      new FunctionTranslation(StringResolver.GetString(-322561656), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561606)),
      new FunctionTranslation(StringResolver.GetString(-322561617), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561569)),
      new FunctionTranslation(StringResolver.GetString(-322561586), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561600)),
      new FunctionTranslation(StringResolver.GetString(-322561550), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561564)),
      new FunctionTranslation(StringResolver.GetString(-322561770), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561787)),
      new FunctionTranslation(StringResolver.GetString(-322561741), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561564)),
      new FunctionTranslation(StringResolver.GetString(-322561698), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561787)),
      new FunctionTranslation(StringResolver.GetString(-322561722), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561672)),
      new FunctionTranslation(StringResolver.GetString(-322561687), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561889)),
      new FunctionTranslation(StringResolver.GetString(-322561899), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561641)),
      new FunctionTranslation(StringResolver.GetString(-322561914), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561861)),
      new FunctionTranslation(StringResolver.GetString(-322561873), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561861)),
      new FunctionTranslation(StringResolver.GetString(-322561827), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561846)),
      new FunctionTranslation(StringResolver.GetString(-322561793), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561810)),
      new FunctionTranslation(StringResolver.GetString(-322561820), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561810)),
      new FunctionTranslation(StringResolver.GetString(-322562032), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561985)),
      new FunctionTranslation(StringResolver.GetString(-322561998), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561810)),
      new FunctionTranslation(StringResolver.GetString(-322562011), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561985)),
      new FunctionTranslation(StringResolver.GetString(-322561961), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561972)),
      new FunctionTranslation(StringResolver.GetString(-322561982), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322561939)),
      new FunctionTranslation(StringResolver.GetString(-322561099), FunctionTranslationStrategy.Rename, StringResolver.GetString(-322548096)),
      new FunctionTranslation(StringResolver.GetString(-322561057), FunctionTranslationStrategy.Structural, StringResolver.GetString(-322561072)),
      new FunctionTranslation(StringResolver.GetString(-322561088), FunctionTranslationStrategy.Structural, StringResolver.GetString(-322561033)),
      new FunctionTranslation(StringResolver.GetString(-322561255), FunctionTranslationStrategy.Structural, StringResolver.GetString(-322561267)),
      new FunctionTranslation(StringResolver.GetString(-322561166), FunctionTranslationStrategy.Structural, StringResolver.GetString(-322561176)),
      new FunctionTranslation(StringResolver.GetString(-322561383), FunctionTranslationStrategy.Structural, StringResolver.GetString(-322561395)),
      new FunctionTranslation(StringResolver.GetString(-322561355), FunctionTranslationStrategy.Structural, StringResolver.GetString(-322561368)),
      new FunctionTranslation(StringResolver.GetString(-322561341), FunctionTranslationStrategy.Structural, StringResolver.GetString(-322561290)),
      new FunctionTranslation(StringResolver.GetString(-322561520), FunctionTranslationStrategy.Structural, StringResolver.GetString(-322561531)),
      new FunctionTranslation(StringResolver.GetString(-322561486), FunctionTranslationStrategy.Custom, StringResolver.GetString(-322561495)),
      new FunctionTranslation(StringResolver.GetString(-322560624), FunctionTranslationStrategy.Custom, StringResolver.GetString(-322560633)),
      new FunctionTranslation(StringResolver.GetString(-322560514), FunctionTranslationStrategy.Custom, StringResolver.GetString(-322560526)),
      new FunctionTranslation(StringResolver.GetString(-322560763), FunctionTranslationStrategy.Custom, StringResolver.GetString(-322560711)),
      new FunctionTranslation(StringResolver.GetString(-322560696), FunctionTranslationStrategy.Custom, StringResolver.GetString(-322560646)),
      new FunctionTranslation(StringResolver.GetString(-322560807), FunctionTranslationStrategy.Custom, StringResolver.GetString(-322560821)),
      new FunctionTranslation(StringResolver.GetString(-322561355), FunctionTranslationStrategy.UnsupportedFAB008, StringResolver.GetString(-322561010)),
      new FunctionTranslation(StringResolver.GetString(-322561341), FunctionTranslationStrategy.UnsupportedFAB008, StringResolver.GetString(-322561010)),
      new FunctionTranslation(StringResolver.GetString(-322561520), FunctionTranslationStrategy.UnsupportedFAB008, StringResolver.GetString(-322560909)),
      new FunctionTranslation(StringResolver.GetString(-322560054), FunctionTranslationStrategy.UnsupportedFAB008, StringResolver.GetString(-322560010)),
      new FunctionTranslation(StringResolver.GetString(-322560234), FunctionTranslationStrategy.UnsupportedFAB008, StringResolver.GetString(-322560010)),
      new FunctionTranslation(StringResolver.GetString(-322560253), FunctionTranslationStrategy.UnsupportedFAB008, StringResolver.GetString(-322560010)),
      new FunctionTranslation(StringResolver.GetString(-322560207), FunctionTranslationStrategy.UnsupportedFAB008, StringResolver.GetString(-322560010))
   };
}
