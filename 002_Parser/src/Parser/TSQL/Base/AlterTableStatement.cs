/*
 * Holds a parsed Teradata ALTER TABLE statement as one wide node: sixteen scalar options in plain
 * fields behind Get/Set pairs, eight optional single children and six owned lists. Which of them
 * carry meaning depends on the alter kind and flags set by the parser, and this node never checks
 * that a combination is consistent. Child properties record this statement as the parent of what
 * they store. Each list is created empty on first read with this statement as owner.
 * AcceptChildren visits the single children, then the lists, then the base content.
 */
namespace Parser.TSQL.Base
{
    using Parser.Base;
    using System;
    using System.Text;
    using System.Text.Json;
    using System.Text.Json.Serialization;

    /// <summary>
    /// Represents the Alter table statement.
    /// </summary>
    internal sealed class AlterTableStatement : Parser.Teradata.Ast.Statement
    {
        /// <summary>
        /// Booleans start false and enum fields start at their enum default until they are set.
        /// </summary>
        bool isIfExists;
        /// <summary>
        /// Setting alterKind changes no other state; every child and list stays available whatever
        /// kind is stored.
        /// </summary>
        Parser.Teradata.AlterTableKind alterKind;
        /// <summary>
        /// switchState holds an OnOff enum value rather than a bool, so its starting value is the
        /// enum default, not false.
        /// </summary>
        Parser.Teradata.OnOff switchState;
        /// <summary>
        /// These booleans are set one by one with no cross-checks, so any combination can be stored
        /// and each must be read on its own.
        /// </summary>
        bool hasRestrict;
        bool isCascadeDelete;
        bool isNoCheck;
        bool isValidated;
        bool isDeferred;
        bool isEnabled;
        bool isExclusive;
        bool isOnline;
        /// <summary>
        /// constraintAction and constraintDml are separate enums, so the action and the DML kind
        /// are set and read independently.
        /// </summary>
        Parser.Teradata.ConstraintFunctionAction constraintAction;
        Parser.Teradata.ConstraintFunctionDml constraintDml;
        Parser.Teradata.TypeDropKind typeDropKind;
        bool isInlined;
        Parser.Teradata.MethodKind methodKind;
        /// <summary>
        /// The six lists start null and are created only by their properties; code in this class
        /// that reads these fields directly can meet null.
        /// </summary>
        Parser.Base.OwnedList<Parser.TSQL.Base.AlterCompileNode> columns;
        Parser.Base.OwnedList<global::DataTypeNode2> indexes;
        Parser.Base.OwnedList<global::OperandPairNode4> constraints;
        Parser.Base.OwnedList<global::PairChildNode> partitions;
        Parser.Base.OwnedList<global::RoutineCharacteristicsNode> rules;
        Parser.Base.OwnedList<global::AlterTableActionNode> options;
        /// <summary>
        /// Single children should be assigned through their properties, since only the property
        /// setters link the child to this statement as parent.
        /// </summary>
        global::QualifiedNameExpression primary;
        global::QualifiedNameExpression secondary;
        global::QualifiedNameExpression tertiary;
        /// <summary>
        /// quaternary is an IdentifierNode, while primary, secondary, tertiary, left, right and
        /// extra are qualified-name expressions.
        /// </summary>
        global::IdentifierNode quaternary;
        /// <summary>
        /// rangeNode holds a StringLiteral2 and backs the Range property; it is a child node, not
        /// the TextRange given to the constructor.
        /// </summary>
        global::StringLiteral2 rangeNode;
        global::QualifiedNameExpression left;
        global::QualifiedNameExpression right;
        global::QualifiedNameExpression extra;

        // Methods
        public AlterTableStatement(Parser.Base.TextRange range) : base(range)
        {
        }

        /// <summary>
        /// Every Get/Set pair is a plain read or write with no validation; none touches parent
        /// links, lists or other fields.
        /// </summary>
        internal bool GetIsIfExists()
        {
            return this.isIfExists;
        }
        internal void SetIsIfExists(bool value)
        {
            this.isIfExists = value;
        }
        internal Parser.Teradata.AlterTableKind GetAlterKind()
        {
            return this.alterKind;
        }
        internal void SetAlterKind(Parser.Teradata.AlterTableKind value)
        {
            this.alterKind = value;
        }
        internal Parser.Teradata.OnOff GetSwitchState()
        {
            return this.switchState;
        }
        internal void SetSwitchState(Parser.Teradata.OnOff value)
        {
            this.switchState = value;
        }
        internal bool GetHasRestrict()
        {
            return this.hasRestrict;
        }
        internal void SetHasRestrict(bool value)
        {
            this.hasRestrict = value;
        }
        internal bool GetIsCascadeDelete()
        {
            return this.isCascadeDelete;
        }
        internal void SetIsCascadeDelete(bool value)
        {
            this.isCascadeDelete = value;
        }
        internal bool GetIsNoCheck()
        {
            return this.isNoCheck;
        }
        internal void SetIsNoCheck(bool value)
        {
            this.isNoCheck = value;
        }
        internal bool GetIsValidated()
        {
            return this.isValidated;
        }
        internal void SetIsValidated(bool value)
        {
            this.isValidated = value;
        }
        internal bool GetIsDeferred()
        {
            return this.isDeferred;
        }
        internal void SetIsDeferred(bool value)
        {
            this.isDeferred = value;
        }
        internal bool GetIsEnabled()
        {
            return this.isEnabled;
        }
        internal void SetIsEnabled(bool value)
        {
            this.isEnabled = value;
        }
        /// <summary>
        /// IsExclusive and IsOnline are independent of each other and of the constraint flags;
        /// setting one leaves all other fields unchanged.
        /// </summary>
        internal bool GetIsExclusive()
        {
            return this.isExclusive;
        }
        internal void SetIsExclusive(bool value)
        {
            this.isExclusive = value;
        }
        internal bool GetIsOnline()
        {
            return this.isOnline;
        }
        internal void SetIsOnline(bool value)
        {
            this.isOnline = value;
        }
        /// <summary>
        /// The constraint action keeps the enum default until set, so a caller cannot tell an unset
        /// action from one explicitly set to that default.
        /// </summary>
        internal Parser.Teradata.ConstraintFunctionAction GetConstraintAction()
        {
            return this.constraintAction;
        }
        internal void SetConstraintAction(Parser.Teradata.ConstraintFunctionAction value)
        {
            this.constraintAction = value;
        }
        internal Parser.Teradata.ConstraintFunctionDml GetConstraintDml()
        {
            return this.constraintDml;
        }
        internal void SetConstraintDml(Parser.Teradata.ConstraintFunctionDml value)
        {
            this.constraintDml = value;
        }
        /// <summary>
        /// TypeDropKind and MethodKind, like the other enums here, are only stored and are not
        /// passed to the visitor by AcceptChildren.
        /// </summary>
        internal Parser.Teradata.TypeDropKind GetTypeDropKind()
        {
            return this.typeDropKind;
        }
        internal void SetTypeDropKind(Parser.Teradata.TypeDropKind value)
        {
            this.typeDropKind = value;
        }
        internal bool GetIsInlined()
        {
            return this.isInlined;
        }
        internal void SetIsInlined(bool value)
        {
            this.isInlined = value;
        }
        internal Parser.Teradata.MethodKind GetMethodKind()
        {
            return this.methodKind;
        }
        internal void SetMethodKind(Parser.Teradata.MethodKind value)
        {
            this.methodKind = value;
        }

        // Overrides

        /// <summary>
        /// Returns the node name.
        /// </summary>
        public override string NodeName => StringResolver.GetString(-322511545);

        /// <summary>
        /// Accepts the children of the node.
        /// </summary>
        /// <typeparam name="TVisitor">Type of the visitor.</typeparam>
        /// <param name="visitor">Visitor.</param>
        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            // One nodes
            if (this.Primary != null) visitor.Visit(this.Primary);
            // Single children are visited in declaration order, Primary through Extra, each
            // skipped when null and all before any list entry.
            if (this.Secondary != null) visitor.Visit(this.Secondary);
            if (this.Tertiary != null) visitor.Visit(this.Tertiary);
            if (this.Quaternary != null) visitor.Visit(this.Quaternary);
            if (this.Range != null) visitor.Visit(this.Range);
            if (this.Left != null) visitor.Visit(this.Left);
            if (this.Right != null) visitor.Visit(this.Right);
            if (this.Extra != null) visitor.Visit(this.Extra);
            // Many nodes
            foreach (var item in this.Columns) if (item != null) visitor.Visit(item);
            // After Columns, the lists come in the order Indexes, Constraints, Partitions, Rules,
            // Options, with null entries skipped. Reading each property here creates its list if
            // absent, so a visited statement ends with all six allocated.
            foreach (var item in this.Indexes) if (item != null) visitor.Visit(item);
            foreach (var item in this.Constraints) if (item != null) visitor.Visit(item);
            foreach (var item in this.Partitions) if (item != null) visitor.Visit(item);
            foreach (var item in this.Rules) if (item != null) visitor.Visit(item);
            foreach (var item in this.Options) if (item != null) visitor.Visit(item);
            // Tokens and simple objects
            base.AcceptChildren(ref visitor);
        }

        // Properties
        [Parser.Base.Child]
        internal global::QualifiedNameExpression Primary
        {
            get
            {
                return this.primary;
            }
            set
            {
                this.primary = value;
                // A null value clears the field and skips SetParentNode; the node stored before is
                // not detached here.
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::QualifiedNameExpression Secondary
        {
            get
            {
                return this.secondary;
            }
            set
            {
                this.secondary = value;
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::QualifiedNameExpression Tertiary
        {
            get
            {
                return this.tertiary;
            }
            set
            {
                this.tertiary = value;
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::IdentifierNode Quaternary
        {
            get
            {
                return this.quaternary;
            }
            set
            {
                this.quaternary = value;
                // Quaternary is linked as a child the same way as the qualified-name children
                // despite its different type.
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::StringLiteral2 Range
        {
            get
            {
                return this.rangeNode;
            }
            set
            {
                this.rangeNode = value;
                // The same rule holds for Range: only a non-null literal is given this statement
                // as parent.
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::QualifiedNameExpression Left
        {
            get
            {
                return this.left;
            }
            set
            {
                this.left = value;
                // Left and Right are independent children of the same type; each setter touches
                // only its own field.
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::QualifiedNameExpression Right
        {
            get
            {
                return this.right;
            }
            set
            {
                this.right = value;
                value?.SetParentNode(this);
            }
        }
        [Parser.Base.Child]
        internal global::QualifiedNameExpression Extra
        {
            get
            {
                return this.extra;
            }
            set
            {
                this.extra = value;
                value?.SetParentNode(this);
            }
        }

        // Collections
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<Parser.TSQL.Base.AlterCompileNode> Columns
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                // Creates the list owned by this statement on first read; later reads return that
                // same instance, so entries added through the property persist.
                return this.columns ?? (this.columns = new Parser.Base.OwnedList<Parser.TSQL.Base.AlterCompileNode>(this));
            }
        }
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<global::DataTypeNode2> Indexes
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                return this.indexes ?? (this.indexes = new Parser.Base.OwnedList<global::DataTypeNode2>(this));
            }
        }
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<global::OperandPairNode4> Constraints
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                // Constraints holds OperandPairNode4 entries; like every list here it is owned by
                // this statement from the moment it is created.
                return this.constraints ?? (this.constraints = new Parser.Base.OwnedList<global::OperandPairNode4>(this));
            }
        }
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<global::PairChildNode> Partitions
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                return this.partitions ?? (this.partitions = new Parser.Base.OwnedList<global::PairChildNode>(this));
            }
        }
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<global::RoutineCharacteristicsNode> Rules
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                return this.rules ?? (this.rules = new Parser.Base.OwnedList<global::RoutineCharacteristicsNode>(this));
            }
        }
        [Parser.Base.Child]
        internal Parser.Base.OwnedList<global::AlterTableActionNode> Options
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
            get
            {
                // Options holds AlterTableActionNode entries and is separate from the scalar
                // option fields above; it is created lazily like the other lists.
                return this.options ?? (this.options = new Parser.Base.OwnedList<global::AlterTableActionNode>(this));
            }
        }
    }
}
