/*
 * A statement node with five optional single children: three simple names, a quoted string literal
 * and an on/off option node. Each setter stores its child and makes this node the parent.
 * AcceptChildren visits Target, Value, Source, Alias and Options in that order, then the base
 * children.
 */
using Parser.TSQL.Base.Ast;
using Parser.Base;

internal sealed class DeclarationStatement(TextRange range) : Statement(range)
{
    private SimpleName target;
    private QuotedStringLiteral value;
    private SimpleName source;
    private SimpleName alias;
    private OnOffOptionNode options;

    [Child]
    internal SimpleName Target {
        get {
            return target;
        }
        set {
            target = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal QuotedStringLiteral Value {
        get {
            return this.value;
        }
        set {
            // The backing field has the same name as the setter's implicit value parameter, so
            // this.value is required. Writing value = value would leave the field unchanged and
            // only re-parent the node.
            this.value = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Source {
        get {
            return source;
        }
        set {
            source = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal SimpleName Alias {
        get {
            return alias;
        }
        set {
            alias = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OnOffOptionNode Options {
        get {
            return options;
        }
        set {
            options = value;
            value?.SetParentNode(this);
        }
    }
    
    public override string NodeName => StringResolver.GetString(-322554748);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Target is not null) {
            visitor.Visit(Target);
        }

        if (Value is not null) {
            visitor.Visit(Value);
        }

        if (Source is not null) {
            visitor.Visit(Source);
        }

        if (Alias is not null) {
            visitor.Visit(Alias);
        }

        if (Options is not null) {
            visitor.Visit(Options);
        }
        base.AcceptChildren(ref visitor);
    }
}
