using Parser.Base;
using Parser.TSQL.Base;
using Parser.TSQL.Base.Ast;
using System;
using System.Runtime.CompilerServices;


internal sealed class ColumnListNode : AstNode {
    public ColumnListNode(TextRange textRange) : base(textRange) {
    }
    OwnedList<IdentifierExpression> columns;	
    [Child]
    internal OwnedList<IdentifierExpression> Columns {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => columns ?? (columns = new OwnedList<IdentifierExpression>(this));
    }
    public override string NodeName => StringResolver.GetString(-322516313);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Columns is not null) {
            foreach (IdentifierExpression child in Columns) {
                if (child is not null) {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}


internal sealed class BodyStatement2 : Statement {
    public BodyStatement2(TextRange textRange) : base(textRange) {
    }
    SimpleName body;	
    [Child]
    internal SimpleName Body {
        get => body;
        set {
            body = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => StringResolver.GetString(-322553713);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Body is not null) {
            visitor.Visit(Body);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}


internal abstract class ExpressionBase : Parser.Db2.Ast.Expression {
    protected ExpressionBase(TextRange textRange) : base(textRange) {
    }
}


internal sealed class ClauseWithItems : AstNode {
    public ClauseWithItems(TextRange textRange) : base(textRange) {
    }
    OwnedList<WrapperNode11> items;	
    QuotedStringLiteral header;	
    [Child]
    internal QuotedStringLiteral Header {
        get => header;
        set {
            header = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OwnedList<WrapperNode11> Items {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => items ?? (items = new OwnedList<WrapperNode11>(this));
    }
    public override string NodeName => StringResolver.GetString(-322563749);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Header is not null) {
            visitor.Visit(Header);
        }
        if (Items is not null) {
            foreach (WrapperNode11 child in Items) {
                if (child is not null) {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}


internal sealed class EntryListNode3 : AstNode {
    public EntryListNode3(TextRange textRange) : base(textRange) {
    }
    OwnedList<OwnedEntriesNode> entries;	
    [Child]
    internal OwnedList<OwnedEntriesNode> Entries {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => entries ?? (entries = new OwnedList<OwnedEntriesNode>(this));
    }
    public override string NodeName => StringResolver.GetString(-322441278);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Entries is not null) {
            foreach (OwnedEntriesNode child in Entries) {
                if (child is not null) {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}


internal sealed class PrepareStatement : Parser.Db2.Ast.Statement {
    public PrepareStatement(TextRange textRange) : base(textRange) {
    }
    internal Parser.Omni.Ast.Prepare ToOmniPrepare() {
        return this switch {
            _ => new Parser.Omni.Ast.Prepare(TextRange) {
                         StatementName = Name.ToOmniIdentifier(),
                         FromString = Value.AsOmniExpression() as Parser.Omni.Ast.StringLiteral
                     }
        };
    }
    IdentifierExpression name;	
    QualifiedName2 dataType;	
    Parser.Db2.Ast.Expression valueExpression;	
    Parser.Db2.Ast.Expression fallback;	
    [Child]
    internal IdentifierExpression Name {
        get => name;
        set {
            name = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal QualifiedName2 DataType {
        get => dataType;
        set {
            dataType = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal Parser.Db2.Ast.Expression Value {
        get => valueExpression;
        set {
            valueExpression = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal Parser.Db2.Ast.Expression Fallback {
        get => fallback;
        set {
            fallback = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => StringResolver.GetString(-322515487);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Name is not null) {
            visitor.Visit(Name);
        }
        if (DataType is not null) {
            visitor.Visit(DataType);
        }
        if (Value is not null) {
            visitor.Visit(Value);
        }
        if (Fallback is not null) {
            visitor.Visit(Fallback);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}


internal sealed class CreateIndexStatement4 : Statement {
    public CreateIndexStatement4(TextRange textRange) : base(textRange) {
    }
    internal IndexType GetIndexKind() => this switch {
        _ => indexKind
    };
    internal void SetIndexKind(IndexType set) {
        this.indexKind = set;
    }
    internal bool GetClustered() => this switch {
        _ => clustered
    };
    internal void SetClustered(bool set) {
        this.clustered = set;
    }
    internal bool GetUnique() => this switch {
        _ => unique
    };
    internal void SetUnique(bool set) {
        this.unique = set;
    }
    IndexType indexKind = default;	
    bool clustered = default;	
    bool unique = default;	
    NumericLiteral table;	
    SimpleName filter;	
    SimpleName includeClause;	
    WhereClause2 options;	
    SimpleName withClause;	
    SimpleName onClause;	
    FullyQualifiedNameNode keyLength;	
    FullyQualifiedNameNode fillFactor;	
    SimpleName partition;	
    FullyQualifiedNameNode order;	
    SimpleName storage;	
    OwnedList<ConstraintEntry> keyColumns;	
    OwnedList<SimpleName> includeColumns;	
    OwnedList<IndexDefinition> parameters;	
    OwnedList<SimpleName> predicates;	
    OwnedList<ChildBlockNode> hints;	
    [Child]
    internal NumericLiteral Table {
        get => table;
        set {
            table = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName Filter {
        get => filter;
        set {
            filter = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName IncludeClause {
        get => includeClause;
        set {
            includeClause = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal WhereClause2 Options {
        get => options;
        set {
            options = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName WithClause {
        get => withClause;
        set {
            withClause = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName OnClause {
        get => onClause;
        set {
            onClause = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal FullyQualifiedNameNode KeyLength {
        get => keyLength;
        set {
            keyLength = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal FullyQualifiedNameNode FillFactor {
        get => fillFactor;
        set {
            fillFactor = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName Partition {
        get => partition;
        set {
            partition = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal FullyQualifiedNameNode Order {
        get => order;
        set {
            order = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal SimpleName Storage {
        get => storage;
        set {
            storage = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal OwnedList<ConstraintEntry> KeyColumns {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => keyColumns ?? (keyColumns = new OwnedList<ConstraintEntry>(this));
    }
    [Child]
    internal OwnedList<SimpleName> IncludeColumns {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => includeColumns ?? (includeColumns = new OwnedList<SimpleName>(this));
    }
    [Child]
    internal OwnedList<IndexDefinition> Parameters {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => parameters ?? (parameters = new OwnedList<IndexDefinition>(this));
    }
    [Child]
    internal OwnedList<SimpleName> Predicates {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => predicates ?? (predicates = new OwnedList<SimpleName>(this));
    }
    [Child]
    internal OwnedList<ChildBlockNode> Hints {
        [MethodImpl(MethodImplOptions.AggressiveInlining)]
        get => hints ?? (hints = new OwnedList<ChildBlockNode>(this));
    }
    public override string NodeName => StringResolver.GetString(-322514438);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Table is not null) {
            visitor.Visit(Table);
        }
        if (Filter is not null) {
            visitor.Visit(Filter);
        }
        if (IncludeClause is not null) {
            visitor.Visit(IncludeClause);
        }
        if (Options is not null) {
            visitor.Visit(Options);
        }
        if (WithClause is not null) {
            visitor.Visit(WithClause);
        }
        if (OnClause is not null) {
            visitor.Visit(OnClause);
        }
        if (KeyLength is not null) {
            visitor.Visit(KeyLength);
        }
        if (FillFactor is not null) {
            visitor.Visit(FillFactor);
        }
        if (Partition is not null) {
            visitor.Visit(Partition);
        }
        if (Order is not null) {
            visitor.Visit(Order);
        }
        if (Storage is not null) {
            visitor.Visit(Storage);
        }
        if (KeyColumns is not null) {
            foreach (ConstraintEntry child in KeyColumns) {
                if (child is not null) {
                    visitor.Visit(child);
                }
            }
        }
        if (IncludeColumns is not null) {
            foreach (SimpleName child in IncludeColumns) {
                if (child is not null) {
                    visitor.Visit(child);
                }
            }
        }
        if (Parameters is not null) {
            foreach (IndexDefinition child in Parameters) {
                if (child is not null) {
                    visitor.Visit(child);
                }
            }
        }
        if (Predicates is not null) {
            foreach (SimpleName child in Predicates) {
                if (child is not null) {
                    visitor.Visit(child);
                }
            }
        }
        if (Hints is not null) {
            foreach (ChildBlockNode child in Hints) {
                if (child is not null) {
                    visitor.Visit(child);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}


internal sealed class WrapperNode9 : AstNode {
    public WrapperNode9(TextRange textRange) : base(textRange) {
    }
    SimpleName inner;
    [Child]
    internal SimpleName Inner {
        get => inner;
        set {
            inner = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => StringResolver.GetString(-322557502);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Inner is not null) {
            visitor.Visit(Inner);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}


internal sealed class SelectColumnExpression : Parser.Db2.Ast.Expression {
    internal SelectColumnExpression(Parser.Omni.Ast.SelectListItem item) : this(item.TextRange) {
        Expression3 = Parser.Db2.Ast.Expression.FromOmniExpression(item.Expression);
        AliasName = IdentifierExpression.FromOmniIdentifier(item.Alias?.Identifier);
        AliasLiteral = StringLiteralNode.FromOmniStringLiteral(item.Alias?.Literal);
    }
    public SelectColumnExpression(TextRange textRange) : base(textRange) {
    }
    internal Parser.Omni.Ast.SelectListItem ToOmniSelectListItem() {
        return this switch {
            _ => new Parser.Omni.Ast.SelectListItem(TextRange) {
                         Expression = Expression3?.AsOmniExpression(),
                         Alias = Parser.Omni.Ast.Alias.Generate(AliasName?.ToOmniIdentifier(), AliasLiteral?.ToOmniStringLiteral()),
                         Type = Parser.Omni.Ast.ColumnExpressionType.Standard
                     }
        };
    }
    Parser.Db2.Ast.Expression expression;
    StringLiteralNode aliasLiteral;
    IdentifierExpression aliasName;
    [Child]
    internal Parser.Db2.Ast.Expression Expression3 {
        get => expression;
        set {
            expression = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal StringLiteralNode AliasLiteral {
        get => aliasLiteral;
        set {
            aliasLiteral = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal IdentifierExpression AliasName {
        get => aliasName;
        set {
            aliasName = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => StringResolver.GetString(-322515139);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Expression3 is not null) {
            visitor.Visit(Expression3);
        }
        if (AliasLiteral is not null) {
            visitor.Visit(AliasLiteral);
        }
        if (AliasName is not null) {
            visitor.Visit(AliasName);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}


internal sealed class OptionNode : AstNode {
    public OptionNode(TextRange textRange) : base(textRange) {
    }
    SqlExpression option;
    [Child]
    internal SqlExpression Option {
        get => option;
        set {
            option = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => StringResolver.GetString(-322557810);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Option is not null) {
            visitor.Visit(Option);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}


internal sealed class TargetValueNode : AstNode {
    public TargetValueNode(TextRange textRange) : base(textRange) {
    }
    QualifiedNameExpression target;
    Parser.Teradata.Ast.Expression valueExpression;
    [Child]
    internal QualifiedNameExpression Target {
        get => target;
        set {
            target = value;
            value?.SetParentNode(this);
        }
    }
    [Child]
    internal Parser.Teradata.Ast.Expression Value {
        get => valueExpression;
        set {
            valueExpression = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName => StringResolver.GetString(-322515204);
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Target is not null) {
            visitor.Visit(Target);
        }
        if (Value is not null) {
            visitor.Visit(Value);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
