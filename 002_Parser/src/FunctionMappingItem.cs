/*
 * Represents one function mapping item. It holds a kind, an in/out keyword, a security context and
 * two flags, plus a target name, a SubqueryExpression stored as ReturnType, and an owned list of
 * argument expressions. The setters and the lazy Arguments list attach each child to this node.
 * Visitors see Target, then ReturnType, then the arguments in list order, then the base children,
 * so code that depends on visit order meets the name before any argument.
 */
using AstNode = Parser.Base.AstNode;
using Expression = Parser.Teradata.Ast.Expression;
using FunctionMappingItemKind = Parser.Teradata.FunctionMappingItemKind;
using InOutKw = Parser.Teradata.InOutKw;
using OwnedList = Parser.Base.OwnedList<Parser.Teradata.Ast.Expression>;
using SecurityContext = Parser.Teradata.SecurityContext;
using TextRange = Parser.Base.TextRange;
internal sealed class FunctionMappingItem : AstNode
{
  private FunctionMappingItemKind _kind;
  
  /// <summary>
  /// Bool fields start false and enum fields start at their zero value until the matching setter
  /// runs; nothing here checks that the flags and kinds form a consistent combination.
  /// </summary>
  private bool _isDeterministic;
  
  private InOutKw _inOutKeyword;
  
  private SecurityContext _securityContext;
  
  private bool _isInvoker;
  
  private OwnedList _arguments;
  
  private QualifiedNameExpression _target;
  
  private SubqueryExpression _returnType;
  
  public FunctionMappingItem(TextRange a)
      : base(a)
  {
  }
  
  internal FunctionMappingItemKind GetKind()
  {
    return _kind;
  }
  
  internal void SetKind(FunctionMappingItemKind a)
  {
    _kind = a;
  }
  
  internal bool IsDeterministic()
  {
    return _isDeterministic;
  }
  
  internal void SetDeterministic(bool a)
  {
    _isDeterministic = a;
  }
  
  internal InOutKw GetInOutKeyword()
  {
    return _inOutKeyword;
  }
  
  internal void SetInOutKeyword(InOutKw a)
  {
    _inOutKeyword = a;
  }
  
  internal SecurityContext GetSecurityContext()
  {
    return _securityContext;
  }
  
  internal void SetSecurityContext(SecurityContext a)
  {
    _securityContext = a;
  }
  
  internal bool IsInvoker()
  {
    return _isInvoker;
  }
  
  internal void SetInvoker(bool a)
  {
    _isInvoker = a;
  }
  
  [Parser.Base.Child]
  internal QualifiedNameExpression Target
  {
    get
    {
      return _target;
    }
    set
    {
      _target = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal SubqueryExpression ReturnType
  {
    get
    {
      return _returnType;
    }
    set
    {
      _returnType = value;
      value?.SetParentNode(this);
    }
  }
  
  [Parser.Base.Child]
  internal OwnedList Arguments
  {
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.AggressiveInlining)]
    get
    {
      // Built on first access with this node passed as owner, so it is never null and a list that
      // is never read is never allocated.
      return _arguments ??= new OwnedList(this);
    }
  }
  
  /// <inheritdoc/>
  public override string NodeName => StringResolver.GetString(-322620056);
  
  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
    if (Target != null)
    {
      visitor.Visit(Target);
    }
    if (ReturnType != null)
    {
      visitor.Visit(ReturnType);
    }
    if (Arguments != null)
    {
      foreach (Expression item in Arguments)
      {
        // Null entries in the list are skipped rather than passed to the visitor.
        if (item != null)
        {
          visitor.Visit(item);
        }
      }
    }
    base.AcceptChildren(ref visitor);
  }
}
