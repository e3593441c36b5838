internal sealed class StatementBlockNode : Parser.TSQL.Base.Ast.Statement {
    private Parser.Base.OwnedList<SynapseDatabaseOptionNode> items;
    private FullyQualifiedNameNode target;
    private SimpleName alias;
    public StatementBlockNode(Parser.Base.TextRange range) : base(range) {
    }
    [Parser.Base.Child]
    internal FullyQualifiedNameNode Target {
        get {
            return target;
        }
        set {
            target = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SimpleName Alias {
        get {
            return alias;
        }
        set {
            alias = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<SynapseDatabaseOptionNode> Items {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get {
            return items ?? (items = new Parser.Base.OwnedList<SynapseDatabaseOptionNode>(this));
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322535036);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Target != null) {
            visitor.Visit(Target);
        }
        if (Alias != null) {
            visitor.Visit(Alias);
        }
        if (Items != null) {
            foreach (SynapseDatabaseOptionNode item in Items) {
                if (item != null) {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class PairNode6 : Parser.Base.AstNode {
    private OptionsNode left;
    private FlaggedListNode3 right;
    public PairNode6(Parser.Base.TextRange range) : base(range) {
    }
    [Parser.Base.Child]
    internal OptionsNode Left {
        get {
            return left;
        }
        set {
            left = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal FlaggedListNode3 Right {
        get {
            return right;
        }
        set {
            right = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322511814);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Left != null) {
            visitor.Visit(Left);
        }
        if (Right != null) {
            visitor.Visit(Right);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class ColumnConstraintNode2 : Parser.Base.AstNode {
    private Parser.Db2.ColumnOptionType optionType;
    private bool notNull;
    private ExpressionHolder defaultValue;
    private ReferenceConstraint referencesClause;
    private GeneratedColumnDefinition modifier;
    private Parser.Db2.Ast.Expression expression;
    private LobStorageOptionsNode options;
    private QualifiedName2 sizing;
    private IdentifierExpression collation;
    private CheckConstraint2 check;
    private IdentifierExpression constraintName;
    private ConstraintOptions storage;
    public ColumnConstraintNode2(Parser.Base.TextRange range) : base(range) {
    }
    internal Parser.Omni.Ast.ColumnConstraint ToOmniConstraint() {
        Parser.Omni.Ast.ColumnConstraint constraint;
        switch (GetOptionType()) {
        case Parser.Db2.ColumnOptionType.Default:
            constraint = new Parser.Omni.Ast.ColumnConstraint(TextRange){Name = ConstraintName?.ToOmniIdentifier(), Type = Parser.Omni.ColumnConstraintType.Default, Default = DefaultValue.Operand.AsOmniExpression()};
            break;
        case Parser.Db2.ColumnOptionType.Nullability:
            constraint = new Parser.Omni.Ast.ColumnConstraint(TextRange){Type = Parser.Omni.ColumnConstraintType.Nullability, NotNull = GetNotNull()};
            break;
        case Parser.Db2.ColumnOptionType.UniqueConstraint:
            constraint = new Parser.Omni.Ast.ColumnConstraint(TextRange){Type = Parser.Omni.ColumnConstraintType.Unique};
            break;
        case Parser.Db2.ColumnOptionType.PrimaryKeyConstraint:
            constraint = new Parser.Omni.Ast.ColumnConstraint(TextRange){Type = Parser.Omni.ColumnConstraintType.PrimaryKey};
            break;
        case Parser.Db2.ColumnOptionType.CheckConstraint:
            Parser.Omni.Ast.ColumnConstraint checkConstraint = new Parser.Omni.Ast.ColumnConstraint(TextRange){Type = Parser.Omni.ColumnConstraintType.Check};
            if (Check.GetConditionType() != Parser.Db2.CheckConditionType.Expression || Check.Values.Count != 1) {
                throw new System.Exception(StringResolver.GetString(-322510996));
            }
            checkConstraint.CheckExpression = Check.Values[0].AsOmniExpression();
            constraint = checkConstraint;
            break;
        case Parser.Db2.ColumnOptionType.ReferencesConstraint:
            constraint = new Parser.Omni.Ast.ColumnConstraint(TextRange){Type = Parser.Omni.ColumnConstraintType.Referential, References = new Parser.Omni.Ast.ColumnReferencesClause(ReferencesClause.TextRange){ReferencedTable = ReferencesClause.ReferencedTable.ToOmniFullName(), ReferencedColumn = System.Linq.Enumerable.First<IdentifierExpression>(ReferencesClause.Columns).ToOmniIdentifier()}};
            break;
        default:
            throw new System.ArgumentOutOfRangeException(StringResolver.GetString(-322507368), GetOptionType(), null);
        }
        return constraint;
    }
    internal Parser.Db2.ColumnOptionType GetOptionType() {
        return optionType;
    }
    internal void SetOptionType(Parser.Db2.ColumnOptionType value) {
        optionType = value;
    }
    internal bool GetNotNull() {
        return notNull;
    }
    internal void SetNotNull(bool value) {
        notNull = value;
    }
    [Parser.Base.Child]
    internal ExpressionHolder DefaultValue {
        get {
            return defaultValue;
        }
        set {
            defaultValue = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal ReferenceConstraint ReferencesClause {
        get {
            return referencesClause;
        }
        set {
            referencesClause = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal GeneratedColumnDefinition Modifier {
        get {
            return modifier;
        }
        set {
            modifier = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal Parser.Db2.Ast.Expression Expression {
        get {
            return expression;
        }
        set {
            expression = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal LobStorageOptionsNode Options {
        get {
            return options;
        }
        set {
            options = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal QualifiedName2 Sizing {
        get {
            return sizing;
        }
        set {
            sizing = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal IdentifierExpression Collation {
        get {
            return collation;
        }
        set {
            collation = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal CheckConstraint2 Check {
        get {
            return check;
        }
        set {
            check = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal IdentifierExpression ConstraintName {
        get {
            return constraintName;
        }
        set {
            constraintName = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal ConstraintOptions Storage {
        get {
            return storage;
        }
        set {
            storage = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322511170);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (DefaultValue != null) {
            visitor.Visit(DefaultValue);
        }
        if (ReferencesClause != null) {
            visitor.Visit(ReferencesClause);
        }
        if (Modifier != null) {
            visitor.Visit(Modifier);
        }
        if (Expression != null) {
            visitor.Visit(Expression);
        }
        if (Options != null) {
            visitor.Visit(Options);
        }
        if (Sizing != null) {
            visitor.Visit(Sizing);
        }
        if (Collation != null) {
            visitor.Visit(Collation);
        }
        if (Check != null) {
            visitor.Visit(Check);
        }
        if (ConstraintName != null) {
            visitor.Visit(ConstraintName);
        }
        if (Storage != null) {
            visitor.Visit(Storage);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class BinaryOperandNode : Parser.Base.AstNode {
    private SimpleName leftOperand;
    private SimpleName rightOperand;
    public BinaryOperandNode(Parser.Base.TextRange range) : base(range) {
    }
    [Parser.Base.Child]
    internal SimpleName LeftOperand {
        get {
            return leftOperand;
        }
        set {
            leftOperand = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SimpleName RightOperand {
        get {
            return rightOperand;
        }
        set {
            rightOperand = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322547651);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (LeftOperand != null) {
            visitor.Visit(LeftOperand);
        }
        if (RightOperand != null) {
            visitor.Visit(RightOperand);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class TeradataWrapperStatement : Parser.Teradata.Ast.Statement {
    private IdentifierNode inner;
    public TeradataWrapperStatement(Parser.Base.TextRange range) : base(range) {
    }
    [Parser.Base.Child]
    internal IdentifierNode Inner {
        get {
            return inner;
        }
        set {
            inner = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322516707);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Inner != null) {
            visitor.Visit(Inner);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class TsqlWrapperStatement : Parser.TSQL.Base.Ast.Statement {
    private FullyQualifiedNameNode body;
    public TsqlWrapperStatement(Parser.Base.TextRange range) : base(range) {
    }
    [Parser.Base.Child]
    internal FullyQualifiedNameNode Body {
        get {
            return body;
        }
        set {
            body = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322556370);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Body != null) {
            visitor.Visit(Body);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class EncryptorOptionNode : Parser.Base.AstNode {
    private Parser.TSQL.Base.EncryptorOptionType optionType;
    private SimpleName value;
    public EncryptorOptionNode(Parser.Base.TextRange range) : base(range) {
    }
    internal Parser.TSQL.Base.EncryptorOptionType GetOptionType() {
        return optionType;
    }
    internal void SetOptionType(Parser.TSQL.Base.EncryptorOptionType type) {
        optionType = type;
    }
    [Parser.Base.Child]
    internal SimpleName Value {
        get {
            return this.value;
        }
        set {
            this.value = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322559065);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Value != null) {
            visitor.Visit(Value);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class BoundarySpecItemNode : Parser.Base.AstNode {
    private Parser.Db2.BoundarySpecItemType itemType;
    private Parser.Db2.Ast.Expression expression;
    public BoundarySpecItemNode(Parser.Base.TextRange range) : base(range) {
    }
    internal Parser.Db2.BoundarySpecItemType GetItemType() {
        return itemType;
    }
    internal void SetItemType(Parser.Db2.BoundarySpecItemType value) {
        itemType = value;
    }
    [Parser.Base.Child]
    internal Parser.Db2.Ast.Expression Expression {
        get {
            return expression;
        }
        set {
            expression = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322511831);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Expression != null) {
            visitor.Visit(Expression);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class ChildFiveNode : TypedNodeBase {
    private SqlExpression first;
    private SqlExpression second;
    private SimpleName third;
    private SimpleName fourth;
    private SqlExpression fifth;
    public ChildFiveNode(Parser.Base.TextRange range) : base(range) {
    }
    [Parser.Base.Child]
    internal SqlExpression First {
        get {
            return first;
        }
        set {
            first = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SqlExpression Second {
        get {
            return second;
        }
        set {
            second = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SimpleName Third {
        get {
            return third;
        }
        set {
            third = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SimpleName Fourth {
        get {
            return fourth;
        }
        set {
            fourth = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SqlExpression Fifth {
        get {
            return fifth;
        }
        set {
            fifth = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322531854);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (First != null) {
            visitor.Visit(First);
        }
        if (Second != null) {
            visitor.Visit(Second);
        }
        if (Third != null) {
            visitor.Visit(Third);
        }
        if (Fourth != null) {
            visitor.Visit(Fourth);
        }
        if (Fifth != null) {
            visitor.Visit(Fifth);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class FunctionTranslation : System.IEquatable<FunctionTranslation> {
    private string name;
    private Parser.TSQL.Base.Ast.FunctionTranslationStrategy strategy;
    private string target;
    public FunctionTranslation(string name, Parser.TSQL.Base.Ast.FunctionTranslationStrategy strategy, string target) {
        this.name = name;
        this.strategy = strategy;
        this.target = target;
    }
    private FunctionTranslation(FunctionTranslation original) {
        name = original.name;
        strategy = original.strategy;
        target = original.target;
    }
    private System.Type GetEqualityContract() {
        return typeof(FunctionTranslation);
    }
    public string GetName() {
        return name;
    }
    public void SetName(string value) {
        name = value;
    }
    public Parser.TSQL.Base.Ast.FunctionTranslationStrategy GetStrategy() {
        return strategy;
    }
    public void SetStrategy(Parser.TSQL.Base.Ast.FunctionTranslationStrategy value) {
        strategy = value;
    }
    public string GetTarget() {
        return target;
    }
    public void SetTarget(string value) {
        target = value;
    }
    public override string ToString() {
        System.Text.StringBuilder builder = new System.Text.StringBuilder(StringResolver.GetString(-322558223));
        builder.Append(StringResolver.GetString(-322508424));
        if (PrintMembers(builder)) {
            builder.Append(' ');
        }
        builder.Append('}');
        return builder.ToString();
    }
    private bool PrintMembers(System.Text.StringBuilder builder) {
        System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
        builder.Append(StringResolver.GetString(-322558441));
        builder.Append(GetName());
        builder.Append(StringResolver.GetString(-322558461));
        builder.Append(GetStrategy().ToString());
        builder.Append(StringResolver.GetString(-322558417));
        builder.Append(GetTarget());
        return true;
    }
    public static bool operator !=(FunctionTranslation left, FunctionTranslation right) {
        return !(left == right);
    }
    public static bool operator ==(FunctionTranslation left, FunctionTranslation right) {
        return ReferenceEquals(left, right) || left is not null && left.Equals(right);
    }
    public override int GetHashCode() {
        return ((System.Collections.Generic.EqualityComparer<System.Type>.Default.GetHashCode(GetEqualityContract()) * -1521134295 + System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(name)) * -1521134295 + System.Collections.Generic.EqualityComparer<Parser.TSQL.Base.Ast.FunctionTranslationStrategy>.Default.GetHashCode(strategy)) * -1521134295 + System.Collections.Generic.EqualityComparer<string>.Default.GetHashCode(target);
    }
    public override bool Equals(object other) {
        return Equals(other as FunctionTranslation);
    }
    public bool Equals(FunctionTranslation other) {
        return ReferenceEquals(this, other) || other is not null && GetEqualityContract() == other.GetEqualityContract() && System.Collections.Generic.EqualityComparer<string>.Default.Equals(name, other.name) && System.Collections.Generic.EqualityComparer<Parser.TSQL.Base.Ast.FunctionTranslationStrategy>.Default.Equals(strategy, other.strategy) && System.Collections.Generic.EqualityComparer<string>.Default.Equals(target, other.target);
    }
    public FunctionTranslation Clone() {
        return new FunctionTranslation(this);
    }
    public void Deconstruct(out string name, out Parser.TSQL.Base.Ast.FunctionTranslationStrategy strategy, out string target) {
        name = GetName();
        strategy = GetStrategy();
        target = GetTarget();
    }
}
internal sealed class AlterEventNode2 : Parser.Base.AstNode {
    private Parser.TSQL.Base.AlterEventAddDropType actionType;
    private UpdateStatementNode eventName;
    private EventScheduleNode schedule;
    private EventAddClauseNode options;
    private WrapperNode8 body;
    internal AlterEventNode2(Parser.Base.TextRange range) : base(range) {
    }
    [Parser.Base.Child]
    internal UpdateStatementNode EventName {
        get {
            return eventName;
        }
        set {
            eventName = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal EventScheduleNode Schedule {
        get {
            return schedule;
        }
        set {
            schedule = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal EventAddClauseNode Options {
        get {
            return options;
        }
        set {
            options = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal WrapperNode8 Body {
        get {
            return body;
        }
        set {
            body = value;
            value?.SetParentNode(this);
        }
    }
    internal Parser.TSQL.Base.AlterEventAddDropType GetActionType() {
        return actionType;
    }
    internal void SetActionType(Parser.TSQL.Base.AlterEventAddDropType value) {
        actionType = value;
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322559206);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (EventName != null) {
            visitor.Visit(EventName);
        }
        if (Schedule != null) {
            visitor.Visit(Schedule);
        }
        if (Options != null) {
            visitor.Visit(Options);
        }
        if (Body != null) {
            visitor.Visit(Body);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class PairStatement3 : Parser.TSQL.Base.Ast.Statement {
    private SimpleName target;
    private QuotedStringLiteral source;
    public PairStatement3(Parser.Base.TextRange range) : base(range) {
    }
    [Parser.Base.Child]
    internal SimpleName Target {
        get {
            return target;
        }
        set {
            target = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal QuotedStringLiteral Source {
        get {
            return source;
        }
        set {
            source = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322554957);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Target != null) {
            visitor.Visit(Target);
        }
        if (Source != null) {
            visitor.Visit(Source);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class DualOperandNode : Parser.Base.AstNode {
    private QuotedStringLiteral left;
    private QuotedStringLiteral right;
    public DualOperandNode(Parser.Base.TextRange range) : base(range) {
    }
    [Parser.Base.Child]
    internal QuotedStringLiteral Left {
        get {
            return left;
        }
        set {
            left = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal QuotedStringLiteral Right {
        get {
            return right;
        }
        set {
            right = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322560190);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Left != null) {
            visitor.Visit(Left);
        }
        if (Right != null) {
            visitor.Visit(Right);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class ListExpressionNode : TeradataExpressionBase {
    private Parser.Base.OwnedList<CaseNItem> items;
    public ListExpressionNode(Parser.Base.TextRange range) : base(range) {
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<CaseNItem> Items {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get {
            return items ?? (items = new Parser.Base.OwnedList<CaseNItem>(this));
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322621194);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Items != null) {
            foreach (CaseNItem item in Items) {
                if (item != null) {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class FlaggedPairNode2 : SqlExpression {
    private bool flagged;
    private SqlExpression first;
    private SqlExpression second;
    public FlaggedPairNode2(Parser.Base.TextRange range) : base(range) {
    }
    internal bool IsFlagged() {
        return flagged;
    }
    internal void SetFlagged(bool value) {
        flagged = value;
    }
    [Parser.Base.Child]
    internal SqlExpression First {
        get {
            return first;
        }
        set {
            first = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SqlExpression Second {
        get {
            return second;
        }
        set {
            second = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322538243);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (First != null) {
            visitor.Visit(First);
        }
        if (Second != null) {
            visitor.Visit(Second);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class TeradataTripleStatement : Parser.Teradata.Ast.Statement {
    private IdentifierNode head;
    private Parser.Teradata.Ast.Statement middle;
    private IdentifierNode tail;
    public TeradataTripleStatement(Parser.Base.TextRange range) : base(range) {
    }
    [Parser.Base.Child]
    internal IdentifierNode Head {
        get {
            return head;
        }
        set {
            head = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal Parser.Teradata.Ast.Statement Middle {
        get {
            return middle;
        }
        set {
            middle = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal IdentifierNode Tail {
        get {
            return tail;
        }
        set {
            tail = value;
            value?.SetParentNode(this);
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322620837);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Head != null) {
            visitor.Visit(Head);
        }
        if (Middle != null) {
            visitor.Visit(Middle);
        }
        if (Tail != null) {
            visitor.Visit(Tail);
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
internal sealed class TsqlListStatement : Parser.TSQL.Base.Ast.Statement {
    private Parser.Base.OwnedList<SqlExpression> items;
    private SimpleName header;
    private FullyQualifiedNameNode target;
    private SimpleName footer;
    public TsqlListStatement(Parser.Base.TextRange range) : base(range) {
    }
    [Parser.Base.Child]
    internal SimpleName Header {
        get {
            return header;
        }
        set {
            header = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal FullyQualifiedNameNode Target {
        get {
            return target;
        }
        set {
            target = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal SimpleName Footer {
        get {
            return footer;
        }
        set {
            footer = value;
            value?.SetParentNode(this);
        }
    }
    [Parser.Base.Child]
    internal Parser.Base.OwnedList<SqlExpression> Items {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get {
            return items ?? (items = new Parser.Base.OwnedList<SqlExpression>(this));
        }
    }
    public override string NodeName {
        get {
            return StringResolver.GetString(-322554090);
        }
    }
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Header != null) {
            visitor.Visit(Header);
        }
        if (Target != null) {
            visitor.Visit(Target);
        }
        if (Footer != null) {
            visitor.Visit(Footer);
        }
        if (Items != null) {
            foreach (SqlExpression item in Items) {
                if (item != null) {
                    visitor.Visit(item);
                }
            }
        }
        base.AcceptChildren<TVisitor>(ref visitor);
    }
}
