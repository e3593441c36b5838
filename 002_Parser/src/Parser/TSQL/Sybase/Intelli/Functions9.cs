/*
 * Fills the shared methods list once, on first use of the class, from the XML document that
 * MethodsRetriever holds. An entry is taken only when its attribute under one resolved key equals
 * a resolved value that differs from the one Functions8 uses. Each match becomes a FunctionMethod
 * with five text fields copied from its child elements, and the walk stops at the last sibling.
 */
namespace Parser.TSQL.Sybase.Intelli
{
  using System.Collections.Generic;

  public static class Functions9
  {
    public static List<Method> methods;

    static Functions9()
    {
      methods = new List<Method>();

      var node = MethodsRetriever.GetXml().FirstChild.NextSibling.FirstChild;

      while (true)
      {
        if (node.Attributes[StringResolver.GetString(-322528240)].Value == StringResolver.GetString(-322576342))
        {
          var m = new FunctionMethod
          {
            Name = node[StringResolver.GetString(-322491668)].InnerText,
            Category = node[StringResolver.GetString(-322496042)].InnerText,
            Description = node[StringResolver.GetString(-322494089)].InnerText,
            Syntax = node[StringResolver.GetString(-322576127)].InnerText,
            Deterministic = node[StringResolver.GetString(-322523733)].InnerText,
          };

          methods.Add(m);
        }

        try
        {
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
    }
  }
}
