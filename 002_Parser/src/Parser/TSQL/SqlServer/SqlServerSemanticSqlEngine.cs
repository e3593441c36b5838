/*
 * Exposes the shared T-SQL semantic logic to SQL Server callers through ISemanticSqlEngine. Each
 * interface member forwards unchanged to the base class method of the same name.
 */
using Meta;
using Parser.Base.Interfaces;
using Parser.TSQL.Base;

namespace Parser.TSQL.SqlServer
{
  /// <summary>
  /// SqlServer implementation of ISemanticSqlEngine
  /// </summary>
  public sealed class SqlServerSemanticSqlEngine : BaseTSqlSemanticEngine
                                                 , ISemanticSqlEngine
  {
    /// <summary>
    /// Explicit implementations are reached only through an ISemanticSqlEngine reference; callers
    /// holding the class type call the base methods directly.
    /// </summary>
    string ISemanticSqlEngine.ExpandedIfNeeded( ObjectName name )
    {
      return base.ExpandedIfNeeded( name );
    }

    string ISemanticSqlEngine.ExpandedIfNeeded( FullyQualifiedName name )
    {
      return base.ExpandedIfNeeded( name );
    }

    string ISemanticSqlEngine.ExpandedIfNeeded( string name )
    {
      return base.ExpandedIfNeeded( name );
    }

    /// <summary>
    /// Name comparison comes entirely from the base class; nothing specific to SQL Server is added
    /// here.
    /// </summary>
    bool ISemanticSqlEngine.NamesMatch( FullyQualifiedName first, FullyQualifiedName second )
    {
      return base.NamesMatch( first, second );
    }
  }
}
