/*
 * Declares a node that records only an authorization class kind through a Get/Set pair and
 * resolves its own node name.
 */
using Parser.Base;
using Parser.TSQL.Base;

internal sealed class AuthorizationClassNode : AstNode
{
    private AuthorizationClassType                                      __class;
    
    public AuthorizationClassNode(TextRange range) : base(range)
    {
    }

    internal AuthorizationClassType GetClassType()
    {
        return this.__class;
    }

    internal void SetClassType(AuthorizationClassType type)
    {
        this.__class = type;
    }

    public override string NodeName => StringResolver.GetString(-322551838);
}
