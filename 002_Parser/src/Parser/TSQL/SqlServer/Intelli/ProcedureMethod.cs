/*
 * ProcedureMethod marks a Method as a stored procedure. Procedures9 and Procedures8 each fill a
 * public list in a static constructor, which runs on first access to the class. Each walks the
 * children of the second top-level node of the shared MethodsRetriever document and keeps only the
 * nodes whose type attribute equals its own class name. MethodsRetriever.SystemProcedures reads
 * both lists to build its merged name list. Because the document is read just once, content loaded
 * into it after first access is never seen.
 */
using System.Collections.Generic;

namespace Parser.TSQL.SqlServer.Intelli
{
    public class ProcedureMethod : Method
    {
    }
    public static class Procedures9
    {
       public static List<Method> methods; 
        static Procedures9()
        {
            methods = new List<Method>();
            // Reads the shared document at the moment this class is first used.
            var node = MethodsRetriever.GetXml().FirstChild.NextSibling.FirstChild;
            while(true)
            {
                // A node lacking a type attribute throws here. The static constructor then fails
                // with TypeInitializationException, and the class stays unusable.
                if (node.Attributes["type"].Value == "Procedures9")
                {
                    // Each child element must exist, since a missing one throws when its InnerText
                    // is read.
                    var newMethod = new ProcedureMethod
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
					// The walk ends when NextSibling returns null after the last node.
					node = node.NextSibling;
					if (node == null) break;
				}
				catch {
					break;
				}
            }
        }
    }
    public static class Procedures8
    {
       public static List<Method> methods; 
        static Procedures8()
        {
            methods = new List<Method>();
            var node = MethodsRetriever.GetXml().FirstChild.NextSibling.FirstChild;
            while(true)
            {
                // Same walk as Procedures9, keeping only nodes typed Procedures8.
                if (node.Attributes["type"].Value == "Procedures8")
                {
                    var newMethod = new ProcedureMethod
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
