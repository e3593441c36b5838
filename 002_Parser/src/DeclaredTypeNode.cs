/*
 * Represents one declared name with an optional data type, an optional value and a three-state
 * nullability flag. The three children are linked to this node when assigned and are visited in
 * the order name, type, value. The flag is never visited. The node also reports its type to code
 * that works through IHasDeterminedType.
 */
using Parser.Base;
using Parser.Omni.Ast;
using Parser.Omni.Interfaces.Ast;

internal sealed class DeclaredTypeNode : AstNode, IHasDeterminedType
{
   /// <summary>
   /// Null means nullability was not stated, while true and false are explicit choices. Create
   /// never sets this flag.
   /// </summary>
   private bool? _isNullable;
   private SimpleName _identifier;
   private DataTypeReference _dataType;
   private SqlExpression _value;

   public DeclaredTypeNode(TextRange range) : base(range)
   {
   }

   internal bool? GetIsNullable()
   {
      return _isNullable;
   }

   internal void SetIsNullable(bool? value)
   {
      _isNullable = value;
   }

   [Child]
   internal SimpleName Identifier
   {
      get => _identifier;
      set
      {
         _identifier = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal DataTypeReference DataType
   {
      get => _dataType;
      set
      {
         _dataType = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SqlExpression Value
   {
      get => _value;
      set
      {
         _value = value;
         value?.SetParentNode(this);
      }
   }

   /// <summary>
   /// Builds a new definition on every read, with an empty range, by converting the stored data
   /// type. It returns null when no DataType is set, and it ignores both Value and the nullability
   /// flag.
   /// </summary>
   public DataTypeDefinition DeterminedType
   {
      get
      {
         if (DataType != null)
            return new DataTypeDefinition(TextRange.Empty) { Type = AstConverter.ToOmniType(DataType.GetDataType()) };
         return null;
      }
   }

   internal static DeclaredTypeNode Create(string name, DataTypeReference dataType, SqlExpression value)
   {
      return new DeclaredTypeNode(TextRange.Empty)
      {
         Identifier = SimpleName.Create(name),
         DataType = dataType,
         Value = value
      };
   }

   public override string NodeName => StringResolver.GetString(-322563814);

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if (Identifier != null)
         visitor.Visit(Identifier);
      if (DataType != null)
         visitor.Visit(DataType);
      if (Value != null)
         visitor.Visit(Value);
      base.AcceptChildren(ref visitor);
   }
}
