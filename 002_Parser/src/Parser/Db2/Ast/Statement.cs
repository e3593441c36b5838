/*
 * Base for statement nodes and the dispatch that converts each parsed statement into its
 * shared-tree counterpart. AsOmniStatement picks a conversion for each type, returns null for
 * statement kinds that have no counterpart, and wraps conversion failures with the node name. The
 * compilation unit calls it for every statement and drops the nulls. FromOmniStatement covers the
 * reverse direction but recognises no statement type.
 */
using Parser.Base.Interfaces.Ast;
using Parser.Omni.Interfaces.Ast;

namespace Parser.Db2.Ast;

public abstract class Statement : AstNode, Base.Interfaces.Ast.IStatement
{
    protected Statement
    (
        TextRange textRange
    )
        : base(textRange) {
    }

    /// <summary>
    /// Hides the base Scope with a settable property. Code that reaches a node through the base
    /// type sees the base member, not this one.
    /// </summary>
    public new Parser.Base.Binding.Scope? Scope { get; set; }

    public Omni.Ast.Statement? AsOmniStatement()
    {
        try
        {
            // Arms are tried in order and the first matching type wins, so a subclass must come
            // before its base. Arms that yield null produce no shared statement and are filtered
            // out by AsOmniCompilationUnit. Any type not listed throws NotImplementedException
            // naming the node.
            return this switch
            {
                BatchTerminatorStatement o => o.CreateBatchTerminator(),
                CreateTableStatement2 o => o.ToOmniCreateTable(),
                CreateIndexStatement o => o.ToCreateIndex(),
                AlterTableStatement2 o => o.BuildAlterTable(),
                GrantStatement => null,
                CommentStatement o => o.ToOmniComment(),
                SubquerySelectStatement2 o => o.BuildSelect(),
                InsertStatement2 o => o.ToOmniInsert(),
                Db2UpdateStatement o => o.ToOmniUpdate(),
                DeleteStatement2 o => o.ToOmniDelete(),
                DropObjectStatement o => o.CreateDropStatement(),
                TruncateStatement2 o => o.ToOmniTruncate(),
                ProcedureCallStatement o => o.ToOmniProcedureCall(),
                RenameStatement o => o.BuildRenameTable(),
                CommitTransactionStatement o => o.ToOmniCommit(),
                RollbackTranStatement o => o.CreateOmniRollback(),
                Parser.TSQL.Base.SavepointStatement o => o.CreateOmniSavepoint(),
                LockStatement o => o.ToOmniLock(),
                CompoundStatement9 o => o.AsOmniBlock(),
                DbIfStatement o => o.ToOmniIfStatement(),
                CaseStatement3 o => o.ToOmniStatement(),
                WhileNode o => o.ToOmniWhile(),
                LoopNode o => o.ToOmniLoop(),
                RepeatStatement o => o.ToOmniRepeat(),
                ForLoopStatement2 o => o.ToOmniForLoop(),
                LeaveStatement o => o.ToOmniLeave(),
                Db2GotoStatement o => o.ToOmniGoto(),
                GotoNode o => o.BuildGoto(),
                ReturnStatementNode2 o => o.ToOmniReturn(),
                SignalNode o => o.ToOmniSignal(),
                OpenCursorStatement o => o.ToOpenCursor(),
                FetchCursorStatement o => o.BuildFetchCursor(),
                CloseCursorStatement o => o.ToOmniCloseCursor(),
                DeclareStatement o => o.ToOmniStatement(),
                SetStatement2 o => o.ToOmniAssignment(),
                EmptyStatement5 o => o.ToOmniNullStatement(),
                CreateViewStatement5 o => o.BuildOmniView(),
                CreateSchemaStatement o => o.ToOmniCreateSchema(),
                CreateRoleStatement o => o.ToOmniCreateRole(),
                CreateSequenceStatement o => o.BuildCreateSequence(),
                CreateProcedureStatement2 o => o.ToOmniCreateProcedure(),
                CreateFunctionStatement3 o => o.BuildCreateFunction(),
                TriggerDefinition o => o.ToOmniCreateTrigger(),
                CreateTypeStatement => null,
                MergeStatement4 o => o.AsOmniStatement2(),
                PrepareStatement o => o.ToOmniPrepare(),
                DynamicSqlStatement o => o.ToOmniStatement(),
                GrantStatementNode => null,
                TransferStatement => null,
                ConditionalStatement4 => null,
                Db2OtherStatement => null,
                DisconnectNode => null,
                ReleaseStatement => null,
                EmptyStatement2 => null,
                GetDiagnosticsStatement => null,
                DescribeStatement => null,
                NicknameStatement => null,
                CompoundStatement10 => null,
                MergeStatement7 => null,
                AlterItemsStatement => null,
                AccessControlStatement => null,
                PlaceholderStatement => null,
                _ => throw new NotImplementedException($"[{NodeName}] Missing transpilation"),
            };
        }
        catch (Exception e) when (e is not NotImplementedException)
        {
            // Errors other than NotImplementedException are written to the console. They are then
            // rethrown, wrapped with the node name and keeping the original as the inner
            // exception. NotImplementedException skips this filter and passes through unchanged.
            Console.WriteLine(e);
            throw new Exception($"[{NodeName}] Transpilation failed: {e.Message}", e);
        }
    }

    internal static Statement? FromOmniStatement
    (
        Omni.Ast.Statement o
    )
    {
        try
        {
            // Falls back to the runtime type name when the node has no name, so the message never
            // shows an empty prefix.
            string prefix = o.NodeName != string.Empty ? o.NodeName : o.GetType().Name;
            // Every call ends here. The catch filter excludes NotImplementedException, so it
            // reaches the caller unwrapped.
            throw new NotImplementedException($"Trying to transpile from unknown {prefix}");
        }
        catch (Exception e) when (e is not NotImplementedException)
        {
            throw new Exception($"[{o.NodeName}] Trying to transpile: {e.Message}", e);
        }
    }
}
