/*
 * Stores one built-in function's name, category, description, syntax, determinism text and
 * completed flag as read-only values. FunctionCollection creates these from each XML element,
 * sorts them by Name and writes them back out in ToXml.
 */
namespace Parser.TSQL.SqlServer.Intelli
{
    public class FunctionInfo
    {
        private readonly string _name;
        private readonly string _category;
        private readonly string _description;
        private readonly string _syntax;
        private readonly bool _completed;
        /// <summary>
        /// The constructor always assigns this field, so this initial text is always replaced, even
        /// when null is passed in.
        /// </summary>
        private readonly string _deterministic = "Depends on Arguments";

        /// <summary>
        /// Initializes a new instance of the <see cref="FunctionInfo"/> class.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="category">The category.</param>
        /// <param name="description">The description.</param>
        /// <param name="syntax">The syntax.</param>
        /// <param name="deterministic">The deterministic.</param>
        /// <param name="completed">if set to <c>true</c> [completed].</param>
        public FunctionInfo(string name, string category, string description,
                            string syntax,
                            string deterministic,
                            bool completed)
        {
            // Nothing is validated. Name must not be null, though, because FunctionComparer and
            // FindFunction call methods on it.
            _name = name;
            _category = category;
            _description = description;
            _syntax = syntax;
            _deterministic = deterministic;
            _completed = completed;
        }

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// Gets the syntax.
        /// </summary>
        /// <value>The syntax.</value>
        public string Syntax
        {
            get { return _syntax; }
        }

        /// <summary>
        /// Gets the category.
        /// </summary>
        /// <value>The category.</value>
        public string Category
        {
            get { return _category; }
        }

        /// <summary>
        /// Gets the description.
        /// </summary>
        /// <value>The description.</value>
        public string Description
        {
            get { return _description; }
        }

        /// <summary>
        /// Gets a value indicating whether this <see cref="FunctionInfo"/> is completed.
        /// </summary>
        /// <value><c>true</c> if completed; otherwise, <c>false</c>.</value>
        public bool Completed
        {
            // Comes from the element's completed attribute and is false when that attribute is
            // absent or unreadable.
            get { return _completed; }
        }

        /// <summary>
        /// Gets the deterministic.
        /// </summary>
        /// <value>The deterministic.</value>
        public string Deterministic
        {
            // Holds free text rather than a bool, copied as-is from the Deterministic element.
            get { return _deterministic; }
        }
    }
}
