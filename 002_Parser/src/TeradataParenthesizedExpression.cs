/*
 * Node for a parenthesized expression in the Teradata tree. It holds one operand, an optional
 * modifier, a data-type qualifier and two owned lists. Each child setter makes this node the
 * parent of a non-null value. The list getters create their list, bound to this node, on first
 * read. Conversion to the common form and evaluation both go through Operand alone.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Teradata.Ast;
using Omni = Parser.Omni;

internal sealed class TeradataParenthesizedExpression : Expression
{
  private OwnedList<Expression> _items;
  private OwnedList<ColumnDefinition3> _extras;
  private Expression _operand;
  private IdentifierNode _modifier;
  private DataTypeNode2 _qualifier;

  public TeradataParenthesizedExpression(TextRange range) : base(range)
  {
  }

  /// <summary>
  /// Builds a common-form parenthesized expression whose list has exactly one entry, the converted
  /// Operand. Modifier, Qualifier, Items and Extras are not carried over. Operand must be set,
  /// since it is dereferenced here.
  /// </summary>
  internal Omni.Ast.ParenthesizedExpression ToOmniParenthesizedExpression()
    => new(TextRange)
    {
      Expressions = new Omni.Ast.Expression[]
      {
        Operand.AsOmniExpression()
      }
    };

  public override Omni.Ast.Expression AsOmniExpression()
    => ToOmniParenthesizedExpression();

  [Child]
  internal Expression Operand
  {
    get => _operand;
    set
    {
      _operand = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal IdentifierNode Modifier
  {
    get => _modifier;
    set
    {
      _modifier = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal DataTypeNode2 Qualifier
  {
    get => _qualifier;
    set
    {
      _qualifier = value;
      value?.SetParentNode(this);
    }
  }

  [Child]
  internal OwnedList<Expression> Items
  {
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    get => _items ??= new OwnedList<Expression>(this);
  }

  [Child]
  internal OwnedList<ColumnDefinition3> Extras
  {
    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    get => _extras ??= new OwnedList<ColumnDefinition3>(this);
  }

  public override object Evaluate()
    => Operand.Evaluate();

  public override string NodeName => nameof(TeradataParenthesizedExpression);

  /// <summary>
  /// Visits the single children in declaration order, then each non-null entry of Items and Extras,
  /// then the base children.
  /// </summary>
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Operand != null)
    {
      visitor.Visit(Operand);
    }

    if (Modifier != null)
    {
      visitor.Visit(Modifier);
    }

    if (Qualifier != null)
    {
      visitor.Visit(Qualifier);
    }

    if (Items != null)
    {
      foreach (Expression child in Items)
      {
        if (child != null)
        {
          visitor.Visit(child);
        }
      }
    }

    if (Extras != null)
    {
      foreach (ColumnDefinition3 child in Extras)
      {
        if (child != null)
        {
          visitor.Visit(child);
        }
      }
    }

    base.AcceptChildren(ref visitor);
  }
}
