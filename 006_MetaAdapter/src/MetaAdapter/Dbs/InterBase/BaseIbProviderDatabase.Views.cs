/*
 * The pieces of the InterBase/Firebird adapters that their callers use and no file holds: the view
 * DDL that FetchViews builds from the collected column names and the view's source, the UDF
 * argument mechanism that CreateFuncDdl compares with, and the catalog query of the UDFs that
 * InterbaseDatabase.CreateFunctionsList reads (one row per argument, in argument order, with the
 * type fields GetColumnType reads).
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace MetaAdapter.Dbs.InterBase;

public abstract partial class BaseIbProviderDatabase
{
   /// <summary>
   /// CREATE VIEW with the view's columns in field position order, followed by its source text.
   /// </summary>
   protected string CreateViewDdl(List<string> cols, Meta.Model.View view) =>
      $"CREATE VIEW {Expanded(view.Name)} ({string.Join(", ", cols.Select(Expanded))}) AS{Environment.NewLine}{view.Source}";
}

/// <summary>How a UDF argument is passed (RDB$FUNCTION_ARGUMENTS.RDB$MECHANISM).</summary>
public enum FunctionMechanism
{
   ByValue = 0,
   ByReference = 1,
   ByDescriptor = 2,
   ByBlobDescriptor = 3,
}

/// <summary>Catalog queries of the InterBase adapter.</summary>
internal static class Sql
{
   public const string ListUDFs = """
      SELECT F.RDB$FUNCTION_NAME AS FUNCTION_NAME, F.RDB$MODULE_NAME AS MODULE_NAME, F.RDB$ENTRYPOINT AS ENTRYPOINT,
             F.RDB$RETURN_ARGUMENT AS RETURN_ARGUMENT, A.RDB$ARGUMENT_POSITION AS FIELD_POSITION, A.RDB$MECHANISM AS MECHANISM,
             A.RDB$FIELD_TYPE, A.RDB$FIELD_SUB_TYPE, A.RDB$FIELD_SCALE, A.RDB$FIELD_LENGTH, A.RDB$FIELD_PRECISION AS RF_PRECISION,
             C.RDB$CHARACTER_SET_NAME AS CHARACTER_SET_NAME
      FROM RDB$FUNCTIONS F
      JOIN RDB$FUNCTION_ARGUMENTS A ON A.RDB$FUNCTION_NAME = F.RDB$FUNCTION_NAME
      LEFT JOIN RDB$CHARACTER_SETS C ON C.RDB$CHARACTER_SET_ID = A.RDB$CHARACTER_SET_ID
      WHERE F.RDB$SYSTEM_FLAG IS NULL OR F.RDB$SYSTEM_FLAG = 0
      ORDER BY F.RDB$FUNCTION_NAME, A.RDB$ARGUMENT_POSITION
      """;
}
