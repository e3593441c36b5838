/*
 * Represents a FROM clause as an array of FromClauseItem nodes and answers queries over them.
 * AllInfos joins the context infos of every item, GetSingleNameAlias finds the one plain
 * table-name reference, and AllTableReferences lists all table references. Items uses a set
 * accessor, so the array can be replaced after construction, and each assignment parents the new
 * items.
 */
using Parser.Base;
using Parser.Base.Binding;

namespace Parser.Omni.Ast
{
    public class FromClause : AstNode
    {
        private FromClauseItem[] items;

        public FromClause(TextRange textRange) : base(textRange)
        {

        }

        [Child]
        public FromClauseItem[] Items
        {
            get => items;
            set
            {
                items = value;
                if (value != null)
                    foreach (var item in value)
                        item?.SetParentNode(this);
            }
        }

        public ContextInfo[] AllInfos
        {
            get
            {
                var infos = new List<ContextInfo>();

                // Infos are appended item by item in array order, so the result keeps FROM order;
                // an item that contributes nothing adds no entries.
                foreach (FromClauseItem item in Items)
                    infos.AddRange(item.AllInfos);

                return infos.ToArray();
            }
        }

        public TableNameAlias GetSingleNameAlias()
        {
            // Keeps only items of TableReference type whose reference is a TableNameAlias. For
            // example, one name alias plus one reference of another type gives one match and
            // returns its NameAlias, while two name aliases give two matches and throw.
            TableReference[] references = Items.Where(a => a.Type == FromClauseItemType.TableReference).Select(a => a.TableReference).Where(a => a.Type == TableReferenceType.TableNameAlias).ToArray();

            if (references.Length != 1)
                throw new Exception("The from clause" + " must have one table name reference");

            return references[0].NameAlias;
        }

        public TableReference[] AllTableReferences()
        {
            return Items.Where(a => a.Type == FromClauseItemType.TableReference).Select(a => a.TableReference).ToArray();
        }

        public override string NodeName => "FromClause";

        public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
        {
            if (Items != null)
                foreach (var item in Items)
                    if (item != null)
                        visitor.Visit(item);

            base.AcceptChildren(ref visitor);
        }
    }
}
