/*
 * Records one service option as an AlterServiceOptionType value plus an optional SimpleName
 * setting; the setting is the only child a visitor reaches.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AlterServiceOptionNode : AstNode
{
   /// <summary>
   /// Read and written only through GetOptionType and SetOptionType, never visited as a child.
   /// </summary>
   private AlterServiceOptionType _optionType;
   private SimpleName _setting;

   public AlterServiceOptionNode(
      TextRange textRange) : base(textRange)
   {
   }

   internal AlterServiceOptionType GetOptionType()
      => _optionType;

   internal void SetOptionType(AlterServiceOptionType optionType)
   {
      _optionType = optionType;
   }

   [Child] internal SimpleName Setting
   {
      get => _setting;
      // Makes this node the setting's parent; null leaves the setting empty.
      set
      {
         _setting = value;
         value?.SetParentNode(this);
      }
   }

   public override string NodeName => StringResolver.GetString(-322552344);

   public override void AcceptChildren<TVisitor>(
      ref TVisitor visitor)
   {
      if (Setting is not null)
      {
         visitor.Visit(Setting);
      }

      base.AcceptChildren<TVisitor>(ref visitor);
   }
}
