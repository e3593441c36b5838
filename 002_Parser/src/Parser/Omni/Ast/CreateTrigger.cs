/*
 * Represents a CREATE TRIGGER statement: the trigger's name, the table it is on, an optional
 * source and a body of statements, plus the enum values On and Time and the Events list.
 * Node-valued parts are made children of the trigger when assigned. AcceptChildren walks the name,
 * the table, the source and then each body statement in order.
 */
using Meta;
using Parser.Base;

namespace Parser.Omni.Ast
{
    public class CreateTrigger : ObjectDeclaration
    {
        public CreateTrigger(TextRange textRange) : base(textRange)
        {
        }
        private TriggerOnType onType;
        private TriggerActionTime time;
        private TriggerEventType[] events;

        /// <summary>
        /// Hides the Name inherited from ObjectDeclaration with this node's own FullName.
        /// GetObjectName and AcceptChildren both read this one, while code that reaches the node
        /// through its base type gets the inherited member.
        /// </summary>
        [Child]
        public new FullName Name
        {
            get => name;
            set
            {
                name = value;
                value?.SetParentNode(this);
            }
        }
        private FullName name;

        [Child]
        public FullName TableName
        {
            get => tableName;
            set
            {
                tableName = value;
                value?.SetParentNode(this);
            }
        }
        private FullName tableName;

        [Child]
        public Statement[] Body
        {
            get => body;
            set
            {
                body = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            }
        }
        private Statement[] body;

        public TriggerOnType On { get => onType; set => onType = value; }

        public TriggerActionTime Time { get => time; set => time = value; }

        /// <summary>
        /// Events holds enum values only, so it is neither parented nor visited.
        /// </summary>
        public TriggerEventType[] Events { get => events; set => events = value; }

        [Child]
        public TriggerSource Source
        {
            get => source;
            init
            {
                source = value;
                value?.SetParentNode(this);
            }
        }
        private TriggerSource source;

        /// <summary>
        /// Requires Name to be set; the object name comes from its FullName2.
        /// </summary>
        public override FullyQualifiedName GetObjectName() => this.Name.FullName2;

        public override string NodeName => "CREATE TRIGGER";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Name != null) visitor.Visit(Name);
            if (TableName != null) visitor.Visit(TableName);
            if (Source != null) visitor.Visit(Source);
            if (Body != null) foreach (var item in Body) if (item != null) visitor.Visit(item);
            base.AcceptChildren(ref visitor);
        }
    }
}
