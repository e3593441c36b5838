/*
 * FunctionMethod marks a Method as a function. Functions9 and Functions8 each build their list in
 * a static constructor, which runs on first access to the class. Each walks the children of the
 * second top-level node of the shared MethodsRetriever document and keeps only the nodes whose
 * type attribute matches its own class name. Both read the same document once, so content added to
 * it later is never picked up. The lists are public mutable fields, so any caller can change them.
 */
using System.Collections.Generic;

namespace Parser.TSQL.SqlServer.Intelli
{
    public class FunctionMethod : Method
    {
    }
    public static class Functions9
    {
       /// <summary>
       /// Assigned once by the static constructor below and readable and writable by any caller.
       /// </summary>
       public static List<Method> methods; 
        static Functions9()
        {
            methods = new List<Method>();
            // Reads the shared document at the moment this class is first used.
            var node = MethodsRetriever.GetXml().FirstChild.NextSibling.FirstChild;
            while(true)
            {
                // A node without a type attribute makes this throw. An exception in a static
                // constructor surfaces as TypeInitializationException and leaves the class
                // unusable.
                if (node.Attributes["type"].Value == "Functions9")
                {
                    // Each child element must exist; a missing one throws in the same way.
                    var newMethod = new FunctionMethod
                                        {
                                            Name = node["Name"].InnerText,
                                            Category = node["Category"].InnerText,
                                            Description = node["Description"].InnerText,
                                            Syntax = node["Syntax"].InnerText,
                                            Deterministic = node["Deterministic"].InnerText
                                        };
                    methods.Add(newMethod);
                }
                try {
					// Stops at the last sibling, when NextSibling returns null.
					node = node.NextSibling;
					if (node == null) break;
				}
				catch {
					break;
				}
            }
        }
    }
    public static class Functions8
    {
       public static List<Method> methods; 
        static Functions8()
        {
            var node = MethodsRetriever.GetXml().FirstChild.NextSibling.FirstChild;
            methods = new List<Method>();
            while(true)
            {
                // Same walk as Functions9, filtering on the Functions8 type value.
                if (node.Attributes["type"].Value == "Functions8")
                {
                    var newMethod = new FunctionMethod
                                        {
                                            Name = node["Name"].InnerText,
                                            Category = node["Category"].InnerText,
                                            Description = node["Description"].InnerText,
                                            Syntax = node["Syntax"].InnerText,
                                            Deterministic = node["Deterministic"].InnerText
                                        };
                    methods.Add(newMethod);
                }
                try {
					node = node.NextSibling;
					if (node == null) break;
				}
				catch {
					break;
				}
            }
        }
    }
}
