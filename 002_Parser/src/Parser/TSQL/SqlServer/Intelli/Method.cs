/*
 * Method is a mutable description of a routine: name, syntax, category, description and
 * determinism text. Its strings start out empty, except Deterministic, which starts as blowKey.
 * MethodsRetriever owns the single XmlDocument that the function and procedure lists read in their
 * static constructors. It also offers a merged, sorted list of procedure names and a
 * case-insensitive lookup over any Method list.
 */
using System.Collections;
using System.Collections.Generic;
using System.Xml;

namespace Parser.TSQL.SqlServer.Intelli
{

    public class Method
    {
        private string _name;
        private string _syntax;
        private string _category;
        private string _description;
        private string _deterministic;

        public Method()
        {
            _description = string.Empty;
            _category = string.Empty;
            _syntax = string.Empty;
            _name = string.Empty;
            // Static initializers run before any instance constructor, so blowKey is already set
            // here even though it is declared below.
            _deterministic = blowKey;
        }

        /// <summary>
        /// Default determinism text given to every new Method until its Deterministic property is
        /// set.
        /// </summary>
        public static readonly string blowKey = "Depends on Arguments";

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public string Syntax
        {
            get { return _syntax; }
            set { _syntax = value; }
        }

        public string Category
        {
            get { return _category; }
            set { _category = value; }
        }

        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }

        public string Deterministic
        {
            get { return _deterministic; }
            set { _deterministic = value; }
        }

    }
    public static class MethodsRetriever
    {
        /// <summary>
        /// Created empty in the static constructor and shared by every caller. The reference never
        /// changes, but the document's content can be changed through GetXml.
        /// </summary>
        private static readonly XmlDocument _xml;

        static MethodsRetriever()
        {
            _xml = new XmlDocument();
        }


        public static IEnumerable SystemProcedures
        {
            // Rebuilt on each read, which triggers the Procedures9 and Procedures8 static
            // constructors on first use.
            get
            {
                var strings = new List<string>();
                foreach (var method in Procedures9.methods)
                {
                    strings.Add(method.Name);
                }
                // Adds Procedures8 names only when not already present. For Procedures9 {sp_b,
                // sp_a} and Procedures8 {sp_a, sp_c}, the result is sp_a, sp_b, sp_c after
                // sorting.
                foreach (var method in Procedures8.methods)
                {
                    // Contains is case-sensitive, so names differing only in letter case are both
                    // kept.
                    if (!strings.Contains(method.Name))
                        strings.Add(method.Name);
                }
                strings.Sort();
                return strings;
            }

        }

        public static XmlDocument GetXml()
        {
            return _xml;
        }

        /// <summary>
        /// Returns the first method whose name matches ignoring case, or null when none does. A
        /// null list throws.
        /// </summary>
        public static Method FindMethod(string name, List<Method> methods)
        {
            foreach (var method in methods)
            {
                if (method.Name.Equals(name, System.StringComparison.OrdinalIgnoreCase))
                    return method;
            }
            return null;
        }
    }
}
