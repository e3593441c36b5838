/*
 * Holds one database event kind as an init-only DatabaseEventType; it has no child nodes to visit
 * and reports a fixed node name.
 */
using System;
using Parser.Base;

namespace Parser.Omni.Ast{
    public class DatabaseEvent : AstNode
    {
        private readonly DatabaseEventType _type;

        public DatabaseEvent(TextRange textRange) : base(textRange)
        {
        }
        
        public DatabaseEventType Type { get => _type; init => _type = value; }

        
        public override string NodeName => "DatabaseEvent";
    }
}
