namespace Parser.TSQL.Sybase.Intelli
{
  using System.Collections;
  using System.Collections.Generic;
  using System.Xml;

  /// <summary>
  /// Holds the single XmlDocument that the Functions and Procedures classes walk in their static
  /// constructors through GetXml. It also merges the procedure names from Procedures9 and
  /// Procedures8, and finds an entry by name in a given list.
  /// </summary>
  public static class MethodsRetriever
  {
    private static readonly XmlDocument doc;

    static MethodsRetriever()
    {
      doc = new XmlDocument();
    }

    /// <summary>
    /// Adds all Procedures9 names first, then each Procedures8 name not already present, then
    /// sorts. The Contains check is case-sensitive, so a name in both lists appears once, but names
    /// that differ only in case both appear. Reading this property triggers both procedure classes'
    /// static constructors.
    /// </summary>
    public static IEnumerable SystemProcedures
    {
      get
      {
        var procedures = new List<string>();
        foreach (var p in Procedures9.methods)
        {
          procedures.Add(p.Name);
        }

        foreach (var p in Procedures8.methods)
        {
          if (!procedures.Contains(p.Name))
          {
            procedures.Add(p.Name);
          }
        }

        procedures.Sort();
        return procedures;
      }
    }

    public static XmlDocument GetXml()
    {
      return doc;
    }

    /// <summary>
    /// Scans linearly and returns the first entry whose name matches ignoring case, or null.
    /// </summary>
    public static Method FindMethod(string name, List<Method> methods)
    {
      foreach (var m in methods)
      {
        if (m.Name.Equals(name, System.StringComparison.OrdinalIgnoreCase))
        {
          return m;
        }
      }

      return null;
    }
  }
}
