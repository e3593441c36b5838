/*
 * Walks parsed statement trees with struct visitors that are handed to AcceptChildren by
 * reference, so one visitor, with its result lists, serves the whole descent. The generic
 * collectors gather every node, nodes of one type or filtered nodes, either recursively or from
 * direct children only. CombinedAssessmentHarvester runs one ReferenceCollector pass over each
 * statement. That pass fills four lists: built-in name uses, costly constructs, grants and
 * revokes, and sequence or identity definitions. The collector consults the optional engine
 * extractor where the built-in rules yield nothing, and built-in references nested inside others
 * are dropped afterwards.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Meta;
using Parser.Base;
using Parser.Base.Binding;
using Parser.Base.Interfaces;
using Parser.Omni;
using Parser.Omni.Ast;
namespace Parser.Base;

/// <summary>
/// Value-equal over all four fields; Offset and EndOffset are the source span of the name.
/// </summary>
public readonly struct BuiltInReference(
  string QualifiedName,
  BuiltInKind Kind,
  int Offset,
  int EndOffset)
  : IEquatable<BuiltInReference>
{
  public string QualifiedName { get; init; } = QualifiedName;
  public BuiltInKind Kind { get; init; } = Kind;
  public int Offset { get; init; } = Offset;
  public int EndOffset { get; init; } = EndOffset;

  /// <summary>
  /// Produces text such as "BuiltInReference { QualifiedName = f, Kind = Function, Offset = 10,
  /// EndOffset = 20 }". PrintMembers always returns true, so a space always precedes the closing
  /// brace.
  /// </summary>
  public override string ToString()
  {
    StringBuilder stringBuilder = new StringBuilder("BuiltInReference");
    stringBuilder.Append(" { ");
    if (this.PrintMembers(stringBuilder))
    {
      stringBuilder.Append(' ');
    }
    stringBuilder.Append('}');
    return stringBuilder.ToString();
  }

  private bool PrintMembers(StringBuilder stringBuilder)
  {
    stringBuilder.Append("QualifiedName");
    stringBuilder.Append(" = ");
    stringBuilder.Append((object)this.QualifiedName);
    stringBuilder.Append(", ");
    stringBuilder.Append("Kind");
    stringBuilder.Append(" = ");
    stringBuilder.Append(this.Kind.ToString());
    stringBuilder.Append(", ");
    stringBuilder.Append("Offset");
    stringBuilder.Append(" = ");
    stringBuilder.Append(this.Offset.ToString());
    stringBuilder.Append(", ");
    stringBuilder.Append("EndOffset");
    stringBuilder.Append(" = ");
    stringBuilder.Append(this.EndOffset.ToString());
    return true;
  }

  public static bool operator !=(BuiltInReference left, BuiltInReference right) => !(left == right);

  public static bool operator ==(BuiltInReference left, BuiltInReference right) => left.Equals(right);

  /// <summary>
  /// Folds the four fields in a fixed order, so references that compare equal also hash equal.
  /// </summary>
  public override int GetHashCode()
  {
    return ((EqualityComparer<string>.Default.GetHashCode(this.QualifiedName) * -1521134295 + EqualityComparer<BuiltInKind>.Default.GetHashCode(this.Kind)) * -1521134295 + EqualityComparer<int>.Default.GetHashCode(this.Offset)) * -1521134295 + EqualityComparer<int>.Default.GetHashCode(this.EndOffset);
  }

  public override bool Equals(object obj) => obj is BuiltInReference other && this.Equals(other);

  public bool Equals(BuiltInReference other)
  {
    return EqualityComparer<string>.Default.Equals(this.QualifiedName, other.QualifiedName) && EqualityComparer<BuiltInKind>.Default.Equals(this.Kind, other.Kind) && EqualityComparer<int>.Default.Equals(this.Offset, other.Offset) && EqualityComparer<int>.Default.Equals(this.EndOffset, other.EndOffset);
  }

  public void Deconstruct(
    out string QualifiedName,
    out BuiltInKind Kind,
    out int Offset,
    out int EndOffset)
  {
    QualifiedName = this.QualifiedName;
    Kind = this.Kind;
    Offset = this.Offset;
    EndOffset = this.EndOffset;
  }
}

[AttributeUsage(AttributeTargets.Property, AllowMultiple = false, Inherited = false)]
public sealed class ChildAttribute : Attribute
{
}

/// <summary>
/// Results must be assigned before use, since Add is called on it directly. Each node is added
/// before its children, giving a preorder list.
/// </summary>
public struct CollectAllRecursively : IChildVisitor
{
  public List<AstNode> Results;
  public void Visit(AstNode child)
  {
    this.Results.Add(child);
    child.AcceptChildren(ref this);
  }
}

public struct CollectAllRecursivelyOfType<T> : IChildVisitor where T : AstNode
{
  public List<T> Results;

  public void Visit(AstNode child)
  {
    if (child is T t)
    {
      this.Results.Add(t);
    }
    child.AcceptChildren(ref this);
  }
}

/// <summary>
/// Filter only decides what is added. Children of rejected nodes are still visited.
/// </summary>
public struct CollectAllRecursivelyWhere : IChildVisitor
{
  public List<AstNode> Results;
  public Func<AstNode, bool> Filter;

  public void Visit(AstNode child)
  {
    if (Filter(child))
    {
      this.Results.Add(child);
    }
    child.AcceptChildren(ref this);
  }
}

/// <summary>
/// Does not descend, so only the children passed by one AcceptChildren call are gathered.
/// </summary>
public struct CollectDirectChildren : IChildVisitor
{
  public List<AstNode> Results;

  public void Visit(AstNode child)
  {
    this.Results.Add(child);
  }
}

public struct CollectDirectOfType<T> : IChildVisitor where T : AstNode
{
  public List<T> Results;

  public void Visit(AstNode child)
  {
    if (child is T t)
    {
      this.Results.Add(t);
    }
  }
}

public sealed class CombinedAssessmentHarvester
{
  private readonly IEngineAssessmentExtractor? _engineExtractor;
  private readonly bool _includeBuiltInTypesAndConstants;

  public CombinedAssessmentHarvester(
    IEngineAssessmentExtractor? engineExtractor = null,
    bool includeBuiltInTypesAndConstants = false)
  {
    this._engineExtractor = engineExtractor;
    this._includeBuiltInTypesAndConstants = includeBuiltInTypesAndConstants;
  }

  /// <summary>
  /// The statement nodes themselves are visited, not just their children. Every list except the
  /// built-in one is returned as collected.
  /// </summary>
  public CombinedHarvestResult Collect(
    BaseCompilationUnit? unit,
    bool collectBuiltIns)
  {
    var builtIns = new List<BuiltInReference>();
    var highCosts = new List<HighCostReference>();
    var grants = new List<GrantReference>();
    var sequences = new List<SequenceReference>();
    if (unit == null)
    {
      // A null unit yields four empty lists.
      return new CombinedHarvestResult(new List<BuiltInReference>(), highCosts, grants, sequences);
    }

    var visitor = new ReferenceCollector
    {
      builtIns = builtIns,
      highCostReferences = highCosts,
      grants = grants,
      sequences = sequences,
      engineAssessmentExtractor = this._engineExtractor,
      includeBuiltIns = this._includeBuiltInTypesAndConstants,
      collectBuiltIns = collectBuiltIns
    };
    foreach (AstNode statement in unit.Statements)
    {
      visitor.Visit(statement);
    }

    return new CombinedHarvestResult(DeduplicateBuiltIns(builtIns), highCosts, grants, sequences);
  }

  /// <summary>
  /// Sorts in place by start, longer span first on ties, then keeps a reference only if it starts
  /// at or after the end of the last kept one. For spans [10,20), [10,15), [12,18) and [20,25), the
  /// first is kept with end 20. The next two start before 20 and are dropped, and [20,25) is kept.
  /// </summary>
  private static List<BuiltInReference> DeduplicateBuiltIns(List<BuiltInReference> values)
  {
    values.Sort(static (a, b) =>
    {
      int offset = a.Offset.CompareTo(b.Offset);
      return offset != 0 ? offset : b.EndOffset.CompareTo(a.EndOffset);
    });

    var deduplicated = new List<BuiltInReference>(values.Count);
    int lastEnd = -1;
    foreach (BuiltInReference reference in values)
    {
      if (reference.Offset >= lastEnd)
      {
        deduplicated.Add(reference);
        lastEnd = reference.EndOffset;
      }
    }

    return deduplicated;
  }

  /// <summary>
  /// The flags and list references are copied in once; every nested Visit reaches the same lists
  /// because the struct travels by reference.
  /// </summary>
  private struct ReferenceCollector : IChildVisitor
  {
    public List<BuiltInReference> builtIns;
    public List<HighCostReference> highCostReferences;
    public List<GrantReference> grants;
    public List<SequenceReference> sequences;
    public IEngineAssessmentExtractor? engineAssessmentExtractor;
    public bool includeBuiltIns;
    public bool collectBuiltIns;

    public void Visit(AstNode node)
    {
      // Bound names are classified from their resolution; unbound names are classified only by the
      // extractor, and are skipped when there is none. Types and constants are kept only when
      // includeBuiltIns is set. ClassifyBuiltInKind never yields Type, so that kind can come only
      // from the extractor.
      if (this.collectBuiltIns && node is INameNode nameNode)
      {
        var info = nameNode.Info;
        BuiltInKind? kind = info != null
          ? ClassifyBuiltInKind(info.ResolvedAs, nameNode.AsString)
          : this.engineAssessmentExtractor?.ClassifyUnboundBuiltIn(nameNode);
        if (kind != null && (this.includeBuiltIns || (kind != BuiltInKind.Type && kind != BuiltInKind.Constant)))
        {
          this.builtIns.Add(new BuiltInReference(
            nameNode.AsString,
            kind.Value,
            nameNode.TextRange.Offset,
            nameNode.TextRange.EndOffset));
        }
      }

      // A node gets at most one cost entry. The shown node types take precedence, and the
      // extractor is asked only when none matches.
      HighCostKind? highCost =
        node switch
        {
          DeclareCursor or OpenCursor or FetchCursor or CloseCursor => HighCostKind.Cursor,
          ExecuteDynamicSql => HighCostKind.DynamicSql,
          CreateTrigger => HighCostKind.Trigger,
          Block => HighCostKind.NestedBlock,
          Goto => HighCostKind.GotoStatement,
          BulkInsert => HighCostKind.BulkOperation,
          _ => null
        };

      if ((highCost ?? this.engineAssessmentExtractor?.ClassifyHighCost(node)) is { } cost)
      {
        this.highCostReferences.Add(new HighCostReference(cost, node.TextRange.Offset, node.TextRange.EndOffset));
      }

      // Grant and Revoke nodes are expanded here, and the extractor is asked only for other nodes.
      if (node is Grant grant)
      {
        this.AddGrants(grant);
      }
      else if (node is Revoke revoke)
      {
        this.AddRevokes(revoke);
      }
      else if (this.engineAssessmentExtractor?.ExtractGrants(node) is { Count: > 0 } extractedGrants)
      {
        for (int i = 0; i < extractedGrants.Count; i++)
        {
          this.grants.Add(extractedGrants[i]);
        }
      }

      // Any column with at least one attribute takes the identity branch, even if no attribute is
      // an identity. Such a column is never passed to the extractor.
      if (node is CreateSequence createSequence)
      {
        this.AddCreateSequence(createSequence);
      }
      else if (node is ColumnDefinition { Attributes: { Length: > 0 } } column)
      {
        this.AddIdentityColumn(column, column.Attributes!);
      }
      else if (this.engineAssessmentExtractor?.ExtractSequence(node) is { } sequence)
      {
        this.sequences.Add(sequence);
      }

      // Descending after recording puts a parent before its descendants. Nested constructs, such
      // as a Block inside a Block, each get their own entry.
      node.AcceptChildren(ref this);
    }

    /// <summary>
    /// A dot in the name turns a built-in function or procedure into a package member. Resolved as
    /// BuiltInFunction, "pkg.fn" gives PackageMember and "fn" gives Function. Unlisted resolutions
    /// give null.
    /// </summary>
    private static BuiltInKind? ClassifyBuiltInKind(ResolvedKind resolvedKind, string fqn)
    {
      bool qualified = fqn.Contains('.');
      return resolvedKind switch
      {
        ResolvedKind.BuiltInFunction when qualified => BuiltInKind.PackageMember,
        ResolvedKind.BuiltInFunction => BuiltInKind.Function,
        ResolvedKind.BuiltInProcedure when qualified => BuiltInKind.PackageMember,
        ResolvedKind.BuiltInProcedure => BuiltInKind.Procedure,
        ResolvedKind.BuiltInPackage => BuiltInKind.Package,
        ResolvedKind.BuiltInParameterlessFunction => BuiltInKind.ParameterlessFunction,
        ResolvedKind.BuiltInTable => BuiltInKind.Table,
        ResolvedKind.BuiltInConstant => BuiltInKind.Constant,
        _ => null
      };
    }

    /// <summary>
    /// Emits one entry per permission and principal pair, each carrying the whole statement's span:
    /// 2 permissions and 3 principals give 6 entries. With no permissions, each principal gets one
    /// entry of kind "Permission". With no principals, nothing is recorded. A missing securable or
    /// principal becomes an empty string.
    /// </summary>
    private void AddGrants(Grant grant)
    {
      string securable = grant.Securable?.AsString ?? string.Empty;
      var permissions = grant.Permissions ?? Array.Empty<Permission>();
      var principals = grant.ToPrincipals ?? Array.Empty<FullName>();

      if (permissions.Length == 0)
      {
        foreach (FullName principal in principals)
        {
          this.grants.Add(new GrantReference(
            nameof(Grant),
            nameof(Permission),
            securable,
            principal?.AsString ?? string.Empty,
            grant.TextRange.Offset,
            grant.TextRange.EndOffset));
        }
        return;
      }

      foreach (Permission permission in permissions)
      {
        string permissionKind = permission.Type.ToString();
        foreach (FullName principal in principals)
        {
          this.grants.Add(new GrantReference(
            nameof(Grant),
            permissionKind,
            securable,
            principal?.AsString ?? string.Empty,
            grant.TextRange.Offset,
            grant.TextRange.EndOffset));
        }
      }
    }

    /// <summary>
    /// Follows the same expansion as AddGrants, using the revoke's principals.
    /// </summary>
    private void AddRevokes(Revoke revoke)
    {
      string securable = revoke.Securable?.AsString ?? string.Empty;
      var permissions = revoke.Permissions ?? Array.Empty<Permission>();
      var principals = revoke.Principals ?? Array.Empty<FullName>();

      if (permissions.Length == 0)
      {
        foreach (FullName principal in principals)
        {
          this.grants.Add(new GrantReference(
            nameof(Revoke),
            revoke.All ? nameof(Permission) : nameof(Permission),
            securable,
            principal?.AsString ?? string.Empty,
            revoke.TextRange.Offset,
            revoke.TextRange.EndOffset));
        }
        return;
      }

      foreach (Permission permission in permissions)
      {
        string permissionKind = permission.Type.ToString();
        foreach (FullName principal in principals)
        {
          this.grants.Add(new GrantReference(
            nameof(Revoke),
            permissionKind,
            securable,
            principal?.AsString ?? string.Empty,
            revoke.TextRange.Offset,
            revoke.TextRange.EndOffset));
        }
      }
    }

    /// <summary>
    /// Schema is the name's parent and name its object part, each empty when absent. Only the first
    /// option set is read, so later option sets are ignored.
    /// </summary>
    private void AddCreateSequence(CreateSequence create)
    {
      string sequenceSchema = create.Name?.Parent?.Name ?? string.Empty;
      string sequenceName = create.Name?.Obj?.Name ?? string.Empty;
      var options = create.Options is { Length: > 0 } ? create.Options[0] : null;
      this.sequences.Add(new SequenceReference(
        sequenceSchema,
        sequenceName,
        ReadPositiveInt(options?.Start),
        ReadPositiveInt(options?.Increment),
        ReadPositiveInt(options?.SequenceMinvalue),
        ReadPositiveInt(options?.SequenceMaxvalue),
        ReadPositiveInt(options?.Cache),
        false,
        nameof(CreateSequence),
        create.TextRange.Offset,
        create.TextRange.EndOffset));
    }

    /// <summary>
    /// Records only the first attribute with an identity. The schema is empty, and minimum, maximum
    /// and cache are null.
    /// </summary>
    private void AddIdentityColumn(ColumnDefinition column, ColumnAttribute[] attributes)
    {
      foreach (ColumnAttribute attribute in attributes)
      {
        if (attribute?.Identity is { } identity)
        {
          this.sequences.Add(new SequenceReference(
            string.Empty,
            column.Name?.AsString ?? string.Empty,
            ReadPositiveInt(identity.Seed),
            ReadPositiveInt(identity.Increment),
            null,
            null,
            null,
            false,
            nameof(ColumnAttribute),
            column.TextRange.Offset,
            column.TextRange.EndOffset));
          break;
        }
      }
    }

    /// <summary>
    /// Yields a value only for an integer literal whose text parses as a long. Any other
    /// expression, a missing one or a literal beyond the long range gives null.
    /// </summary>
    private static long? ReadPositiveInt(Expression? expression)
    {
      if (expression is IntegerLiteral literal && long.TryParse(literal.ValueText, out long value))
      {
        return value;
      }

      return null;
    }
  }
}
