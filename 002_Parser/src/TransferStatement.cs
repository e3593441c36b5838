/*
 * A statement node for a transfer of ownership. Two enum fields record the target kind and the
 * new-owner kind. Source and Destination hold qualified names, and Owners holds a list of
 * DataTypeNode entries. The enums are set by the parser through setter methods and are not
 * visited; the visitor sees Source, Destination, then each non-null owner, then the base walk.
 */
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Base.Interfaces;
using Parser.Db2;

internal sealed class TransferStatement : Parser.Db2.Ast.Statement
{
  private TransferTargetType _transferTargetType;
  private TransferNewOwnerType _transferNewOwnerType;

  public TransferStatement(TextRange range) : base(range) { }

  internal TransferTargetType GetTargetType()
  {
      return _transferTargetType;
  }

  internal void SetTargetType(TransferTargetType value)
  {
      _transferTargetType = value;
  }

  internal TransferNewOwnerType GetNewOwnerType()
  {
      return _transferNewOwnerType;
  }

  internal void SetNewOwnerType(TransferNewOwnerType value)
  {
      _transferNewOwnerType = value;
  }

  [Child]
  internal QualifiedName2? Source
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  [Child]
  internal QualifiedName2? Destination
  {
      get;
      set
      {
          field = value;
          value?.SetParentNode(this);
      }
  }

  /// <summary>
  /// Created on first read with this node as its owner, so the list is never null even when no
  /// owners were parsed.
  /// </summary>
  [Child]
  internal OwnedList<DataTypeNode> Owners
  {
      [MethodImpl(MethodImplOptions.AggressiveInlining)]
      get => field ??= new(this);
  }

  public override string NodeName => "TRANSFER_OWNERSHIP";

  public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
  {
      if (Source is not null)
      {
          visitor.Visit(Source);
      }

      if (Destination is not null)
      {
          visitor.Visit(Destination);
      }

      if (Owners is not null)
      {
          foreach (DataTypeNode owner in Owners)
          {
              if (owner is not null)
              {
                  visitor.Visit(owner);
              }
          }
      }

      base.AcceptChildren(ref visitor);
  }
}
