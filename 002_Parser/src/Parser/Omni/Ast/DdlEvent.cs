/*
 * Holds one DDL event kind as an init-only DdlEventType; it has no children and reports a fixed
 * node name.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast{
    public class DdlEvent : AstNode
    {
        private readonly DdlEventType _type;

        public DdlEvent(TextRange textRange) : base(textRange)
        {
        }
        
        public DdlEventType Type { get => _type; init => _type = value; }

        
        public override string NodeName => "DdlEvent";
    }
}
