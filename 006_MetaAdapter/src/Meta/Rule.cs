/*
 * Immutable record of a named schema object and its creation and modification times; the schema
 * and the name are combined into a QualifiedName once, in the constructor.
 */
namespace Meta
{
    public class Rule
    {
        private readonly QualifiedName name;

        private readonly DateTime create;
        private readonly DateTime modify;
        
        public Rule(string pName, string pSchema, DateTime pCreate, DateTime pModify)
        {
            // Schema goes first here, the reverse of the constructor's parameter order.
            this.name = new(pSchema, pName);
            this.create = pCreate;
            this.modify = pModify;
        }

        public QualifiedName Name
        {
            get { return this.name; }
        }
        
        public DateTime CreateDate
        {
            get { return this.create; }
        }

        public DateTime ModifyDate
        {
            get { return this.modify; }
        }
    }
}
