/*
 * Builds the built-in view catalog that name resolution consults. RegisterContexts creates one
 * view context per name, all under the same schema name, and gives each view a column context for
 * every entry of one of the shared name arrays below. Several views reuse the same array, so they
 * end up with identical column lists but separate column objects. The arrays are static and are
 * filled once, when the class is first used. Each call to RegisterContexts builds fresh contexts
 * and appends them to the caller's list in a fixed order.
 */
using System.Collections.Generic;
using Parser.Base;
using Parser.Base.Binding;

/// <summary>
/// Catalog of built-in system contexts used during name resolution. Each entry is registered
/// under a shared schema name and carries the list of its member names.
/// </summary>
internal static class BuiltinContextCatalog
{
    /// <summary>
    /// Column names for the first three registered views. The arrays are filled at type
    /// initialization, so every registration that uses an array reuses the same string instances.
    /// The same lookup values recur across sets, so one column name can belong to views built from
    /// different arrays.
    /// </summary>
    private static readonly string[] s_columnSet1 =
    [
        StringResolver.GetString(-322622490),
        StringResolver.GetString(-322622699),
        StringResolver.GetString(-322622715),
        StringResolver.GetString(-322622665),
        StringResolver.GetString(-322622681),
        StringResolver.GetString(-322622640),
        StringResolver.GetString(-322622594),
        StringResolver.GetString(-322622612),
        StringResolver.GetString(-322622822),
        StringResolver.GetString(-322622842),
        StringResolver.GetString(-322622796),
        StringResolver.GetString(-322622811),
        StringResolver.GetString(-322622774),
        StringResolver.GetString(-322622735),
        StringResolver.GetString(-322622951),
        StringResolver.GetString(-322622967),
        StringResolver.GetString(-322622925),
        StringResolver.GetString(-322622881),
        StringResolver.GetString(-322622908),
        StringResolver.GetString(-322622867),
        StringResolver.GetString(-322622053),
        StringResolver.GetString(-322622079),
        StringResolver.GetString(-322622039),
        StringResolver.GetString(-322621991)
    ];

    /// <summary>
    /// Column names shared by the fourth, fifth and sixth registered views. It begins with the same
    /// two lookups as the first set.
    /// </summary>
    private static readonly string[] s_columnSet2 =
    [
        StringResolver.GetString(-322622490),
        StringResolver.GetString(-322622699),
        StringResolver.GetString(-322622007),
        StringResolver.GetString(-322621962),
        StringResolver.GetString(-322621979),
        StringResolver.GetString(-322622189),
        StringResolver.GetString(-322622147),
        StringResolver.GetString(-322622166),
        StringResolver.GetString(-322622122),
        StringResolver.GetString(-322622139),
        StringResolver.GetString(-322622096),
        StringResolver.GetString(-322622822),
        StringResolver.GetString(-322622109),
        StringResolver.GetString(-322622328),
        StringResolver.GetString(-322622294),
        StringResolver.GetString(-322622243),
        StringResolver.GetString(-322622263),
        StringResolver.GetString(-322622220),
        StringResolver.GetString(-322532115),
        StringResolver.GetString(-322622240),
        StringResolver.GetString(-322622454),
        StringResolver.GetString(-322622403),
        StringResolver.GetString(-322622594),
        StringResolver.GetString(-322622967),
        StringResolver.GetString(-322622925),
        StringResolver.GetString(-322622881),
        StringResolver.GetString(-322622867)
    ];

    /// <summary>
    /// Column names for the seventh and eighth registered views.
    /// </summary>
    private static readonly string[] s_columnSet3 =
    [
        StringResolver.GetString(-322622490),
        StringResolver.GetString(-322622594),
        StringResolver.GetString(-322622419),
        StringResolver.GetString(-322622371),
        StringResolver.GetString(-322622681),
        StringResolver.GetString(-322622640),
        StringResolver.GetString(-322622389),
        StringResolver.GetString(-322622341),
        StringResolver.GetString(-322622360),
        StringResolver.GetString(-322622822),
        StringResolver.GetString(-322622967),
        StringResolver.GetString(-322622925),
        StringResolver.GetString(-322622881),
        StringResolver.GetString(-322621544),
        StringResolver.GetString(-322622867),
        StringResolver.GetString(-322622053)
    ];

    /// <summary>
    /// Column names for the ninth and tenth registered views.
    /// </summary>
    private static readonly string[] s_columnSet4 =
    [
        StringResolver.GetString(-322622490),
        StringResolver.GetString(-322622699),
        StringResolver.GetString(-322621555),
        StringResolver.GetString(-322621509),
        StringResolver.GetString(-322621525),
        StringResolver.GetString(-322621480),
        StringResolver.GetString(-322622007),
        StringResolver.GetString(-322621496),
        StringResolver.GetString(-322622594),
        StringResolver.GetString(-322622967),
        StringResolver.GetString(-322622925),
        StringResolver.GetString(-322622881),
        StringResolver.GetString(-322621451),
        StringResolver.GetString(-322622867),
        StringResolver.GetString(-322621467),
        StringResolver.GetString(-322621678)
    ];

    /// <summary>
    /// Column names for the eleventh registered view only.
    /// </summary>
    private static readonly string[] s_columnSet5 =
    [
        StringResolver.GetString(-322621635),
        StringResolver.GetString(-322622594),
        StringResolver.GetString(-322621652),
        StringResolver.GetString(-322621614),
        StringResolver.GetString(-322622419),
        StringResolver.GetString(-322621576),
        StringResolver.GetString(-322621598),
        StringResolver.GetString(-322621811),
        StringResolver.GetString(-322622822),
        StringResolver.GetString(-322622967),
        StringResolver.GetString(-322622925),
        StringResolver.GetString(-322622881),
        StringResolver.GetString(-322621769),
        StringResolver.GetString(-322621788),
        StringResolver.GetString(-322621739),
        StringResolver.GetString(-322621757)
    ];

    /// <summary>
    /// Short member list for the twelfth and thirteenth views. Every entry except the fourth also
    /// appears in the next set.
    /// </summary>
    private static readonly string[] s_columnSet6 =
    [
        StringResolver.GetString(-322621711),
        StringResolver.GetString(-322622490),
        StringResolver.GetString(-322622371),
        StringResolver.GetString(-322622699),
        StringResolver.GetString(-322621723),
        StringResolver.GetString(-322621933)
    ];

    /// <summary>
    /// Column names for the fourteenth and fifteenth registered views.
    /// </summary>
    private static readonly string[] s_columnSet7 =
    [
        StringResolver.GetString(-322621711),
        StringResolver.GetString(-322622490),
        StringResolver.GetString(-322622371),
        StringResolver.GetString(-322621950),
        StringResolver.GetString(-322621900),
        StringResolver.GetString(-322621913),
        StringResolver.GetString(-322621723),
        StringResolver.GetString(-322621863),
        StringResolver.GetString(-322621884),
        StringResolver.GetString(-322621933),
        StringResolver.GetString(-322621838),
        StringResolver.GetString(-322621854)
    ];

    /// <summary>
    /// Column names for the sixteenth and seventeenth registered views.
    /// </summary>
    private static readonly string[] s_columnSet8 =
    [
        StringResolver.GetString(-322621635),
        StringResolver.GetString(-322622371),
        StringResolver.GetString(-322625131),
        StringResolver.GetString(-322621576),
        StringResolver.GetString(-322625147),
        StringResolver.GetString(-322625099),
        StringResolver.GetString(-322625115),
        StringResolver.GetString(-322625069),
        StringResolver.GetString(-322625027),
        StringResolver.GetString(-322625043),
        StringResolver.GetString(-322625260),
        StringResolver.GetString(-322625217),
        StringResolver.GetString(-322625233),
        StringResolver.GetString(-322625189),
        StringResolver.GetString(-322625201),
        StringResolver.GetString(-322625157)
    ];

    /// <summary>
    /// Column names for the eighteenth, nineteenth and twentieth registered views.
    /// </summary>
    private static readonly string[] s_columnSet9 =
    [
        StringResolver.GetString(-322621635),
        StringResolver.GetString(-322625179),
        StringResolver.GetString(-322622699),
        StringResolver.GetString(-322622007),
        StringResolver.GetString(-322625392),
        StringResolver.GetString(-322625346),
        StringResolver.GetString(-322625365),
        StringResolver.GetString(-322625319),
        StringResolver.GetString(-322622594),
        StringResolver.GetString(-322622967)
    ];

    /// <summary>
    /// Five-entry list for the twenty-first view. All of its entries but the last also appear in
    /// the first set.
    /// </summary>
    private static readonly string[] s_columnSet10 =
    [
        StringResolver.GetString(-322622490),
        StringResolver.GetString(-322622699),
        StringResolver.GetString(-322622665),
        StringResolver.GetString(-322622612),
        StringResolver.GetString(-322625337)
    ];

    /// <summary>
    /// Column names for the twenty-second and last registered view.
    /// </summary>
    private static readonly string[] s_columnSet11 =
    [
        StringResolver.GetString(-322622490),
        StringResolver.GetString(-322625288),
        StringResolver.GetString(-322622699),
        StringResolver.GetString(-322625509),
        StringResolver.GetString(-322625527),
        StringResolver.GetString(-322625481),
        StringResolver.GetString(-322625500),
        StringResolver.GetString(-322625448),
        StringResolver.GetString(-322625457),
        StringResolver.GetString(-322622594),
        StringResolver.GetString(-322622967),
        StringResolver.GetString(-322622612)
    ];

    /// <summary>
    /// Appends all built-in context entries, each with its members, to <paramref name="target"/>.
    /// </summary>
    public static void RegisterContexts(List<ContextInfo> target)
    {
        // The calls run in this order, so the views land in the target list in this order, after
        // whatever the list already holds. Nothing checks for existing entries, so calling the
        // method twice on one list adds every view twice. The target must not be null, because the
        // first Register call reaches target.Add once it has built its view.
        Register(StringResolver.GetString(-322625411), s_columnSet1);
        Register(StringResolver.GetString(-322625425), s_columnSet1);
        Register(StringResolver.GetString(-322624610), s_columnSet1);
        Register(StringResolver.GetString(-322624621), s_columnSet2);
        Register(StringResolver.GetString(-322624638), s_columnSet2);
        Register(StringResolver.GetString(-322624590), s_columnSet2);
        Register(StringResolver.GetString(-322624604), s_columnSet3);
        Register(StringResolver.GetString(-322624555), s_columnSet3);
        Register(StringResolver.GetString(-322624573), s_columnSet4);
        Register(StringResolver.GetString(-322624526), s_columnSet4);
        Register(StringResolver.GetString(-322624542), s_columnSet5);
        Register(StringResolver.GetString(-322624745), s_columnSet6);
        Register(StringResolver.GetString(-322624764), s_columnSet6);
        Register(StringResolver.GetString(-322624718), s_columnSet7);
        Register(StringResolver.GetString(-322624733), s_columnSet7);
        Register(StringResolver.GetString(-322624687), s_columnSet8);
        Register(StringResolver.GetString(-322624644), s_columnSet8);
        Register(StringResolver.GetString(-322624664), s_columnSet9);
        Register(StringResolver.GetString(-322624871), s_columnSet9);
        Register(StringResolver.GetString(-322624889), s_columnSet9);
        Register(StringResolver.GetString(-322624843), s_columnSet10);
        Register(StringResolver.GetString(-322624862), s_columnSet11);

        // Local helper that captures target. It builds one view context under the common schema
        // name and fills the view with columns before appending it.
        void Register(string name, string[] members)
        {
            // The view gets a two-part name whose first part is the shared schema lookup and whose
            // second part is the given name. It is marked BuiltIn and typed as a View.
            ContextInfo context = new(
                new Meta.FullyQualifiedName(StringResolver.GetString(-322624814), name),
                ResolvedKind.BuiltIn,
                ContextType.View,
                null);

            // A new column context is created for each member on every call, so views built from
            // the same array never share column objects. An empty array would simply yield a view
            // with no columns.
            foreach (string member in members)
            {
                context.AddItem(new ContextInfo(
                    new Meta.FullyQualifiedName(member, false),
                    ResolvedKind.Resolved,
                    ContextType.Column,
                    null));
            }

            // The view is appended only after all its columns are added, so the list never
            // receives a view whose column list is still being filled.
            target.Add(context);
        }
    }
}
