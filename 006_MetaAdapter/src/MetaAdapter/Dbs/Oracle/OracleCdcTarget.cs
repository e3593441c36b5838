/*
 * Specialises the ANSI change-capture script builder for Oracle: it supplies its own statement
 * delimiter and wraps the finished script with a fixed first line and last line.
 */
using System.Text;using Meta.Cdc;

using Meta.Interfaces;
namespace MetaAdapter.Dbs.Oracle;

public partial class OracleCdcTarget(IDatabase db, CdcTargetTableInfo[] tableInfos) : CdcTargetAnsi(db, tableInfos)
{
	protected override string statementDelimiter => StringResolver.GetString(1332330969);
	protected override void ScriptFinalize(StringBuilder script)
	{
		script.Insert(0, StringResolver.GetString(1332318060) + Environment.NewLine);
		script.AppendLine(StringResolver.GetString(1332467275));
	}
}
