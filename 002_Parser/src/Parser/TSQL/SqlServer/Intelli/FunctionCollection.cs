/*
 * Loads built-in function descriptions from an XML file, keeps them sorted by name, looks them up
 * by name and writes them back out as XML. The constructor walks sibling elements under the
 * document's second top-level node and turns each one into a FunctionInfo. It then sorts the list
 * once, so Functions and FindFunction see name order. ToXml rebuilds the whole file as one string,
 * and ToXmlString escapes each field value.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml;

namespace Parser.TSQL.SqlServer.Intelli
{
    public class FunctionCollection
    {
        private readonly List<FunctionInfo> _functions = new List<FunctionInfo>();

        public FunctionCollection(string filename)
        {
            var doc = new XmlDocument();
            doc.Load(filename);
            // Skips the first top-level node, such as an XML declaration, and starts at the first
            // child of the next one.
            var node = doc.FirstChild.NextSibling.FirstChild;
            while (true)
            {
                // Each child element must be present: indexing a missing element yields null,
                // InnerText then throws, and the constructor fails.
                var category = node["Category"].InnerText;
                var name = node["Name"].InnerText;
                var syntax = node["Syntax"].InnerText;
                var description = node["Description"].InnerText;
                var deterministic = node["Deterministic"].InnerText;
                // A missing completed attribute, or a value other than true or false in any letter
                // case, makes the conversion throw; the catch leaves the flag false.
                var completed = false;
                try
                {

                    completed = Convert.ToBoolean(node.Attributes["completed"].Value);
                }catch{}
                var func = new FunctionInfo(name, category, description, syntax, deterministic, completed);
                AddFunction(func);
                try
                {
                    // The loop ends when the last sibling is reached and NextSibling returns null.
                    node = node.NextSibling;
                    if (node == null) break;
                }
                catch
                {
                    break;
                }
            }
            // Sorts once after every entry is added, so the list is in name order from here on.
            _functions.Sort(new FunctionComparer());
        }

        /// <summary>
        /// Gets the functions.
        /// </summary>
        /// <value>The functions.</value>
        public FunctionInfo[] Functions
        {
            // Returns a copy in sorted order, so callers cannot change the collection through it.
            get { return _functions.ToArray(); }
        }

        /// <summary>
        /// Adds the function.
        /// </summary>
        /// <param name="func">The func.</param>
        private void AddFunction(FunctionInfo func)
        {
            _functions.Add(func);
        }

        /// <summary>
        /// Finds the function.
        /// </summary>
        /// <param name="name">The name.</param>
        public FunctionInfo FindFunction(string name)
        {
            foreach (var func in _functions)
            {
                // Linear scan with case-insensitive ordinal matching, returning the first match. A
                // name with no match, including null, gives null.
                if (func.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
                    return func;
            }
            return null;
        }

        /// <summary>
        /// Writes the specified filename.
        /// </summary>
        /// <param name="filename">The filename.</param>
        public void ToXml(string filename)
        {
            // The false argument overwrites any existing file instead of appending to it.
            var sw = new StreamWriter(filename, false, Encoding.GetEncoding("ISO-8859-1"));
            // Starts the text with the XML declaration and the opening Functions root tag.
            var outputText = string.Format("<?xml version=\"1.0\" encoding=\"{0}\"?>\r\n<Functions>\r\n", "ISO-8859-1");
            foreach (var func in _functions)
            {
                // bool.ToString gives "True" or "False", which Convert.ToBoolean reads back when
                // the file is loaded again.
                outputText += @"<Function completed=""" + func.Completed.ToString() + @""">";
                outputText += ToXmlString("Name", func.Name);
                outputText += ToXmlString("Category", func.Category);
                outputText += ToXmlString("Description", func.Description);
                outputText += ToXmlString("Syntax", func.Syntax);
                outputText += ToXmlString("Deterministic", func.Deterministic);
                outputText += "</Function>\r\n";
            }
            outputText += "</Functions>";
            // The whole document is built in memory and written in a single call before the writer
            // is closed.
            sw.Write(outputText);
            sw.Close();
        }

        private static string ToXmlString(string nodeName, string value)
        {
            try
            {
                // A null or empty value, or the literal "&nbsp;", becomes a self-closing element.
                // Reading that element back gives an empty InnerText.
                if (string.IsNullOrEmpty(value) || value == "&nbsp;")
                {
                    return "<" + nodeName + @" xml:space=""preserve"" />";
                }

                var s = string.Empty;
                // Escapes the five predefined XML entities character by character, so a<b&c
                // becomes a&lt;b&amp;c.
                foreach (var c in value)
                {
                    switch (c)
                    {
                        case '<':
                            s += @"&lt;";
                            break;
                        case '>':
                            s += @"&gt;";
                            break;
                        case '"':
                            s += @"&quot;";
                            break;
                        case '\'':
                            s += @"&apos;";
                            break;
                        case '&':
                            s += @"&amp;";
                            break;
                        default:
                            s += c;
                            break;
                    }
                }
                return "<" + nodeName + ">" + s + @"</" + nodeName + ">";
            }
            catch
            {
                // Any failure while escaping falls back to the same empty element as the null
                // case.
                return "<" + nodeName + @" xml:space=""preserve"" />";
            }
        }
    }
}
