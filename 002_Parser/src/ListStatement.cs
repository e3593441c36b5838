/*
 * A statement node with two simple names, an on/off option node and a list of column-alter
 * statements. The single children are re-parented by their setters, and the list is created on
 * first read with this node as owner. Visitors see Primary, Secondary, Extra, then each non-null
 * entry in list order, then the base children.
 */
using Parser.TSQL.Base.Ast;
using Parser.Base;

internal sealed class ListStatement(TextRange range) : Statement(range)
{
    private OwnedList<ColumnAlterStatement> entries;
    private SimpleName primary;
    private SimpleName secondary;
    private OnOffOptionNode extra;

    [Child]
    internal SimpleName Primary {
        get {
            return primary;
        }
        set {
            primary = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Secondary {
        get {
            return secondary;
        }
        set {
            secondary = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode Extra {
        get {
            return extra;
        }
        set {
            extra = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<ColumnAlterStatement> Entries {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get {
            // Reading Entries never yields null, so callers append entries to the returned list.
            // The field stays null until the first read.
            return entries ?? (entries = new OwnedList<ColumnAlterStatement>(this));
        }
    }
    
    public override string NodeName => StringResolver.GetString(-322573201);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Primary is not null) {
            visitor.Visit(Primary);
        }

        if (Secondary is not null) {
            visitor.Visit(Secondary);
        }

        if (Extra is not null) {
            visitor.Visit(Extra);
        }

        if (Entries is not null) {
            foreach (var entry in Entries) {
                if (entry is not null) {
                    visitor.Visit(entry);
                }
            }
        }
        base.AcceptChildren(ref visitor);
    }
}
