/*
 * Loads built-in function metadata from an XML file into a list sorted by name, looks entries up
 * by name ignoring case, and writes the list back out as XML. The constructor walks the sibling
 * entries under the document's second top-level node, reading five child elements and one
 * attribute from each. ToXml rebuilds the same shape by string concatenation, passing every value
 * through AddElement for character escaping. Reading and writing look up element names with the
 * same resolver keys, so a file written by ToXml has the layout the constructor reads.
 */
namespace Parser.TSQL.Sybase.Intelli
{
  using System;
  using System.Collections.Generic;
  using System.IO;
  using System.Xml;

  public class FunctionCollection
  {
    private readonly List<FunctionInfo> functions = new();

    public FunctionCollection(string filename)
    {
      var doc = new XmlDocument();
      doc.Load(filename);
      // Skips the document's first top-level node, such as an XML declaration, and starts at the
      // first child of the next one. The loop expects at least one entry and all five child
      // elements in every entry, because the indexer returns null for a missing element and
      // InnerText then throws.
      var node = doc.FirstChild.NextSibling.FirstChild;

      while (true)
      {
        var category = node[StringResolver.GetString(-322496042)].InnerText;
        var name = node[StringResolver.GetString(-322491668)].InnerText;
        var description = node[StringResolver.GetString(-322494089)].InnerText;
        var syntax = node[StringResolver.GetString(-322576127)].InnerText;
        var deterministic = node[StringResolver.GetString(-322523733)].InnerText;
        // Completed stays false when the attribute is missing or its text is not a boolean. Either
        // the null lookup or Convert.ToBoolean throws, and the empty catch keeps false.
        var completed = false;
        try
        {
          completed = Convert.ToBoolean(node.Attributes[StringResolver.GetString(-322576078)].Value);
        }
        catch { }
        var f = new FunctionInfo(name, category, description, syntax, deterministic, completed);

        this.Add(f);

        try
        {
          // NextSibling returns null after the last entry, which ends the walk.
          node = node.NextSibling;
          if (node == null)
          {
            break;
          }
        }
        catch
        {
          break;
        }
      }

      // Puts entries in FunctionComparer order by Name, whatever their order in the file.
      this.functions.Sort(new FunctionComparer());
    }

    /// <summary>
    /// Returns a copy, so callers cannot reorder or extend the sorted list through it.
    /// </summary>
    public FunctionInfo[] Functions
    {
      get
      {
        return this.functions.ToArray();
      }
    }

    private void Add(FunctionInfo f)
    {
      this.functions.Add(f);
    }

    /// <summary>
    /// Scans linearly and returns the first entry whose name matches ignoring case, or null when
    /// none does. If two names differ only in case, the one earlier in sorted order wins.
    /// </summary>
    public FunctionInfo FindFunction(string name)
    {
      foreach (var f in this.functions)
      {
        if (f.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
        {
          return f;
        }
      }

      return null;
    }

    /// <summary>
    /// Overwrites the file, because append is false, with a document built in memory as one string.
    /// The string starts with a formatted header, then adds one entry per function. Each entry
    /// writes Completed through bool.ToString as True or False, which Convert.ToBoolean in the
    /// constructor reads back, followed by the five child elements in a fixed order.
    /// </summary>
    public void ToXml(string filename)
    {
      var sw = new StreamWriter(filename, false);

      var s = string.Format(StringResolver.GetString(-322576094), StringResolver.GetString(-322576032));

      foreach (var f in this.functions)
      {
        s += StringResolver.GetString(-322576232) + f.Completed.ToString() + StringResolver.GetString(-322576196);
        s += AddElement(StringResolver.GetString(-322491668), f.Name) + StringResolver.GetString(-322576205);
        s += AddElement(StringResolver.GetString(-322496042), f.Category) + StringResolver.GetString(-322576205);
        s += AddElement(StringResolver.GetString(-322494089), f.Description) + StringResolver.GetString(-322576205);
        s += AddElement(StringResolver.GetString(-322576127), f.Syntax) + StringResolver.GetString(-322576205);
        s += AddElement(StringResolver.GetString(-322523733), f.Deterministic) + StringResolver.GetString(-322576205);
        s += StringResolver.GetString(-322576216);
      }

      s += StringResolver.GetString(-322576169);

      sw.Write(s);
      sw.Close();
    }

    /// <summary>
    /// Builds one element text from a name and a value. Null, empty, or one particular resolved
    /// value gives the short form built from the name alone. Otherwise each of the five XML-special
    /// characters is replaced by its resolved text and every other character is copied unchanged.
    /// For example, in "a&lt;b" only the '&lt;' is replaced.
    /// </summary>
    private static string AddElement(string name, string s)
    {
      string ss;

      try
      {
        if (string.IsNullOrEmpty(s) || (s == StringResolver.GetString(-322505773)))
        {
          return StringResolver.GetString(-322481577) + name + StringResolver.GetString(-322576189);
        }

        ss = string.Empty;

        foreach (var c in s)
        {
          switch (c)
          {
            case '<':
              ss += StringResolver.GetString(-322576136);
              break;
            case '>':
              ss += StringResolver.GetString(-322576145);
              break;
            case '"':
              ss += StringResolver.GetString(-322576158);
              break;
            case '\'':
              ss += StringResolver.GetString(-322576361);
              break;
            case '&':
              ss += StringResolver.GetString(-322576376);
              break;
            default:
              ss += c;
              break;
          }
        }

        // Puts the escaped text between two pieces that each contain name.
        return StringResolver.GetString(-322481577) + name + StringResolver.GetString(-322481569) + ss + StringResolver.GetString(-322576324) + name + StringResolver.GetString(-322481569);
      }
      catch
      {
        return StringResolver.GetString(-322481577) + name + StringResolver.GetString(-322576189);
      }
    }
  }
}
