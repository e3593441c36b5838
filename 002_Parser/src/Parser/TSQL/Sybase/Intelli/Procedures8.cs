/*
 * Fills the shared methods list once, on first use of the class, from the XML document that
 * MethodsRetriever holds. Only entries whose attribute under one resolved key equals one resolved
 * value are used. Each match becomes a ProcedureMethod whose five text fields are copied from its
 * child elements. Other entries are skipped, and the walk stops at the last sibling.
 */
namespace Parser.TSQL.Sybase.Intelli
{
  using System.Collections.Generic;

  public static class Procedures8
  {
    public static List<Method> methods;

    static Procedures8()
    {
      methods = new List<Method>();

      var node = MethodsRetriever.GetXml().FirstChild.NextSibling.FirstChild;

      while (true)
      {
        if (node.Attributes[StringResolver.GetString(-322528240)].Value == StringResolver.GetString(-322576260))
        {
          var m = new ProcedureMethod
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
