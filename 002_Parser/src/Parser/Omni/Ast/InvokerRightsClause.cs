/*
 * A childless subclause recording invoker rights; its only data is the Cuser flag, fixed at
 * initialization and never visited.
 */
using System;
using Parser.Base;
namespace Parser.Omni.Ast
{
    public class InvokerRightsClause : Subclause
    {
        public InvokerRightsClause(TextRange textRange) : base(textRange)
        { }

        private readonly Boolean _cuser;

        public Boolean Cuser
        {
            get => _cuser;
            init
            {
                _cuser = value;
            }
        }

        public override String NodeName => "Invoker rights clause";
    }
}
