/*
 * Pairs a CryptoType value with two SimpleName children, Key and Password, both linked to this
 * node when assigned. Traversal visits Key and then Password, skipping whichever is null, and then
 * the base children. The crypto type is a plain field and is never visited.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class KeyProviderNode : AstNode
{
   /// <summary>
   /// This field keeps the enum default until SetCryptoType is called.
   /// </summary>
   private CryptoType _cryptoType;
   private SimpleName _key;
   private SimpleName _password;

   public KeyProviderNode(TextRange range) : base(range)
   {
   }

   internal CryptoType GetCryptoType()
   {
      return _cryptoType;
   }

   internal void SetCryptoType(CryptoType value)
   {
      _cryptoType = value;
   }

   [Child]
   internal SimpleName Key
   {
      get => _key;
      set
      {
         _key = value;
         value?.SetParentNode(this);
      }
   }

   [Child]
   internal SimpleName Password
   {
      get => _password;
      set
      {
         _password = value;
         value?.SetParentNode(this);
      }
   }

   public override string NodeName => StringResolver.GetString(-322559760);

   public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
   {
      if (Key != null)
         visitor.Visit(Key);
      if (Password != null)
         visitor.Visit(Password);
      base.AcceptChildren(ref visitor);
   }
}
