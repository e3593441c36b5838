/*
 * Models a Teradata table constraint and converts it to the shared Omni constraint form. The
 * parser stores a constraint kind through SetConstraintType and fills only the slots that kind
 * uses: key columns for unique and primary keys, a check expression, or a foreign-key list whose
 * head carries the referenced table. ToOmniConstraint switches on the stored kind and copies only
 * the matching children into a new Omni.Ast.TableConstraint with the same text range, so the kind
 * must be set before conversion.
 */
using System;
using System.Linq;
using Parser.Base;
using Parser.Teradata;
using Parser.Teradata.Ast;
using Omni = Parser.Omni;

internal sealed class TableConstraintNode3(TextRange range) : AstNode(range)
{
    /// <summary>
    /// This is plain state, not a child. It holds the enum's zero value until SetConstraintType is
    /// called, and it alone decides which branch ToOmniConstraint takes.
    /// </summary>
    private TableConstraintType constraintType;
    private OwnedList<IdentifierNode> keyColumns;
    private Expression defaultExpression;
    private Expression checkExpression;
    private ChildListNode foreignKey;
    private IdentifierNode constraintName;

    /// <summary>
    /// Visited as a child, but ToOmniConstraint never copies it for any constraint kind.
    /// </summary>
    [Child]
    internal Expression DefaultExpression {
        get {
            return defaultExpression;
        }
        set {
            defaultExpression = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal Expression CheckExpression {
        get {
            return checkExpression;
        }
        set {
            checkExpression = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal ChildListNode ForeignKey {
        get {
            return foreignKey;
        }
        set {
            foreignKey = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal IdentifierNode ConstraintName {
        get {
            return constraintName;
        }
        set {
            constraintName = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    internal OwnedList<IdentifierNode> KeyColumns {
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
        get {
            // The list is created on first read with this node as owner, so the property never
            // returns null. Callers add columns to the returned list because there is no setter.
            return keyColumns ?? (keyColumns = new OwnedList<IdentifierNode>(this));
        }
    }

    /// <summary>
    /// Builds a new Omni constraint on every call. The constraint name is converted when present
    /// and left null otherwise.
    /// </summary>
    internal Omni.Ast.TableConstraint ToOmniConstraint()
    {
        Omni.Ast.TableConstraint result;
        switch (GetConstraintType()) {
            case TableConstraintType.Unique: {
                // Each key column becomes its own DescendableExpression holding a single
                // identifier. For example, columns (a, b) yield two entries of one expression
                // each, in list order. An empty list gives an empty array.
                result = new Omni.Ast.TableConstraint(TextRange) {
                    Name = ConstraintName?.ToOmniIdentifier(),
                    Type = Omni.TableConstraintType.Unique, 
                    KeyColumns = KeyColumns.Select(x => new Omni.Ast.DescendableExpression(x.TextRange) { Expressions = new Omni.Ast.Expression[] { x.ToOmniIdentifier() } })
                        .ToArray()
                };
                break;
            }
            case TableConstraintType.PrimaryKey: {
                // Same shape as the unique case; only the Omni constraint type differs.
                result = new Omni.Ast.TableConstraint(TextRange) {
                    Name = ConstraintName?.ToOmniIdentifier(),
                    Type = Omni.TableConstraintType.PrimaryKey,
                    KeyColumns = KeyColumns.Select(x => new Omni.Ast.DescendableExpression(x.TextRange) { Expressions = new Omni.Ast.Expression[] { x.ToOmniIdentifier() } })
                        .ToArray()
                };
                break;
            }
            case TableConstraintType.Check: {
                // Only the name and the check expression are carried over. Key columns and the
                // foreign-key list are ignored for this kind.
                result = new Omni.Ast.TableConstraint(TextRange) {
                    Name = ConstraintName?.ToOmniIdentifier(),
                    Type = Omni.TableConstraintType.Check, 
                    CheckExpression = CheckExpression.AsOmniExpression()
                };
                break;
            }
            case TableConstraintType.ForeignKey: {
                // The referencing columns come from ForeignKey.Children. The referenced table, its
                // columns and the check option all come from ForeignKey.Head, and the references
                // clause takes the head's text range. NotForReplication is always false here.
                result = new Omni.Ast.TableConstraint(TextRange) {
                    Name = ConstraintName?.ToOmniIdentifier(),
                    Type = Omni.TableConstraintType.ForeignKey,
                    ForeignKey = new Omni.Ast.ForeignKey(TextRange) {
                        NotForReplication = false, 
                        Columns = ForeignKey.Children.Select(x => x.ToOmniIdentifier()).ToArray(), 
                        References = new Omni.Ast.ReferencesClause(ForeignKey.Head.TextRange) {
                            ReferencedTable = ForeignKey.Head.Expression.ToOmniFullName(),
                            ReferencedColumns = ForeignKey.Head.Arguments.Select(x => x.ToOmniIdentifier()).ToArray(),
                            CheckOption = ForeignKey.Head.GetNullableFlag()
                        }
                    }
                };
                break;
            }
            default:
                // Any constraint kind other than these four has no conversion and throws
                // NotImplementedException.
                throw new NotImplementedException();
        }
        return result;
    }

    internal TableConstraintType GetConstraintType()
    {
        return constraintType;
    }

    internal void SetConstraintType(TableConstraintType value)
    {
        constraintType = value;
    }

    public override string NodeName => StringResolver.GetString(-322506766);

    /// <summary>
    /// Visits the default, check, foreign key and name, then each key column, then the base
    /// children. The constraint kind itself is never visited.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (DefaultExpression is not null) {
            visitor.Visit(DefaultExpression);
        }

        if (CheckExpression is not null) {
            visitor.Visit(CheckExpression);
        }

        if (ForeignKey is not null) {
            visitor.Visit(ForeignKey);
        }

        if (ConstraintName is not null) {
            visitor.Visit(ConstraintName);
        }

        // Reading KeyColumns here allocates an empty list if none exists, so an unset list makes
        // the loop run zero times. Null entries are skipped.
        if (KeyColumns is not null) {
            foreach (var keyColumn in KeyColumns) {
                if (keyColumn is not null) {
                    visitor.Visit(keyColumn);
                }
            }
        }

        base.AcceptChildren(ref visitor);
    }
}
