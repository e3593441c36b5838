/*
 * Exports view, procedure or function definitions from a database to the change writer. When the
 * request is enabled the current database is used; otherwise it is the database whose alias is the
 * request's script text. A database that cannot parse produces a failure result that includes its
 * name. A template script carries the request's type, flag and name. The branch chosen by the
 * operation awaits the matching fetch and then calls a local writer, which clones the template,
 * attaches the fetched items and writes the clone.
 */
using System.Linq;
using System.Threading.Tasks;

public static class DdlExporter {
	public static async Task<Util.ResultTuple> ExportDdlAsync(WorkItemExecutor source, DdlStatement request, ChangeWriter output) {
		Meta.Interfaces.IDatabase database = request.GetIsEnabled() ? source.CurrentDatabase : source.GetDatabaseByAlias(request.GetScriptText());
		Meta.Interfaces.IParsingDatabase parsingDatabase = database as Meta.Interfaces.IParsingDatabase;
		if (parsingDatabase == null) {
			return Util.ResultTuple.Failure($"{ResourceStrings.GetString(-1948843941)}{database.Name}{ResourceStrings.GetString(-1948843964)}", ResourceStrings.GetString(-1948843051));
		}
		DdlScript script = new DdlScript();
		script.SetDdlType(request.GetOperation());
		script.SetIsEnabled(request.GetIsEnabled());
		script.SetName(request.GetScriptText());
		// An operation other than these three writes nothing but still returns success.
		switch (request.GetOperation()) {
		case ReplicationEngine.WorkItems.Metadata.DdlType.Views:
			// The fetch is awaited before WriteViews reads Views, and the same order holds in the
			// other two branches.
			await parsingDatabase.FetchViewsDdl();
			await WriteViews();
			break;
		case ReplicationEngine.WorkItems.Metadata.DdlType.Procedures:
			await parsingDatabase.FetchProceduresDdl();
			await WriteProcedures();
			break;
		case ReplicationEngine.WorkItems.Metadata.DdlType.Functions:
			await parsingDatabase.FetchFunctionsDdl();
			await WriteFunctions();
			break;
		}
		return Util.ResultTuple.Success;

		Task WriteViews() {
			// ToArray enumerates Views once, here, so the script gets a fixed array.
			MetaAdapter.Base.Model.ViewModel[] views = parsingDatabase.Views.Select(c => (MetaAdapter.Base.Model.ViewModel)c).ToArray();
			DdlScript updated = script.Clone();
			updated.SetViews(views);
			return output.WriteDdlScriptAsync(updated);
		}

		Task WriteProcedures() {
			MetaAdapter.Base.Model.ProcedureModel[] procedures = parsingDatabase.Procedures.Select(c => (MetaAdapter.Base.Model.ProcedureModel)c).ToArray();
			DdlScript updated = script.Clone();
			updated.SetProcedures(procedures);
			return output.WriteDdlScriptAsync(updated);
		}

		Task WriteFunctions() {
			MetaAdapter.Base.Model.FunctionModel[] functions = parsingDatabase.Functions.Select(c => (MetaAdapter.Base.Model.FunctionModel)c).ToArray();
			DdlScript updated = script.Clone();
			updated.SetFunctions(functions);
			return output.WriteDdlScriptAsync(updated);
		}
	}
}
