using Parser.TSQL.Base;

internal sealed partial class AlterStatementParser : TSqlSemanticLookahead
{
    private bool peek_data_type()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.LocalVar:
            case TokenId.TempVar:
            case TokenId.Multiplication:
            case TokenId.Cursor:
            case TokenId.Double:
            case TokenId.Table:
            case TokenId.Bigint:
            case TokenId.Binary:
            case TokenId.Bit:
            case TokenId.Char:
            case TokenId.Character:
            case TokenId.Date:
            case TokenId.Datetime:
            case TokenId.Datetime2:
            case TokenId.Datetimeoffset:
            case TokenId.Dec:
            case TokenId.Decimal:
            case TokenId.Float:
            case TokenId.Geography:
            case TokenId.Geometry:
            case TokenId.Hierarchyid:
            case TokenId.Image:
            case TokenId.Int:
            case TokenId.Integer:
            case TokenId.Money:
            case TokenId.Nchar:
            case TokenId.Ntext:
            case TokenId.Numeric:
            case TokenId.Nvarchar:
            case TokenId.Real:
            case TokenId.Rowversion:
            case TokenId.Smalldatetime:
            case TokenId.Smallint:
            case TokenId.Smallmoney:
            case TokenId.Sql_Variant:
            case TokenId.Sysname:
            case TokenId.Text:
            case TokenId.Time:
            case TokenId.Timestamp:
            case TokenId.Tinyint:
            case TokenId.Uniqueidentifier:
            case TokenId.Varbinary:
            case TokenId.Varchar:
            case TokenId.Xml:
                return true;
            default:
                return AheadIsIdentifier() || AheadIsDataTypeName();
        }
    }

    private bool peek_data_type_scalar()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Double:
            case TokenId.Bigint:
            case TokenId.Binary:
            case TokenId.Bit:
            case TokenId.Char:
            case TokenId.Date:
            case TokenId.Datetime:
            case TokenId.Datetime2:
            case TokenId.Datetimeoffset:
            case TokenId.Decimal:
            case TokenId.Float:
            case TokenId.Geography:
            case TokenId.Geometry:
            case TokenId.Hierarchyid:
            case TokenId.Image:
            case TokenId.Int:
            case TokenId.Integer:
            case TokenId.Money:
            case TokenId.Nchar:
            case TokenId.Ntext:
            case TokenId.Numeric:
            case TokenId.Nvarchar:
            case TokenId.Real:
            case TokenId.Smalldatetime:
            case TokenId.Smallint:
            case TokenId.Smallmoney:
            case TokenId.Sql_Variant:
            case TokenId.Time:
            case TokenId.Timestamp:
            case TokenId.Tinyint:
            case TokenId.Uniqueidentifier:
            case TokenId.Varbinary:
            case TokenId.Varchar:
            case TokenId.Xml:
                return true;
            default:
                return AheadIsDataTypeName();
        }
    }

    private bool peek_checkalloc()
    {
        return GetLookAheadTokenKind() == TokenId.Checkalloc;
    }

    private bool peek_checkcatalog()
    {
        return GetLookAheadTokenKind() == TokenId.Checkcatalog;
    }

    private bool peek_checkconstraints_repairoption()
    {
        return GetLookAheadTokenKind() == TokenId.Checkconstraints;
    }

    private bool peek_checkdb()
    {
        return GetLookAheadTokenKind() == TokenId.Checkdb;
    }

    private bool peek_checkfilegroup()
    {
        return GetLookAheadTokenKind() == TokenId.Checkfilegroup;
    }

    private bool peek_checkident()
    {
        return GetLookAheadTokenKind() == TokenId.Checkident;
    }

    private bool peek_checktable()
    {
        return GetLookAheadTokenKind() == TokenId.Checktable;
    }

    private bool peek_cleantable()
    {
        return GetLookAheadTokenKind() == TokenId.Cleantable;
    }

    private bool peek_clonedatabase()
    {
        return GetLookAheadTokenKind() == TokenId.Clonedatabase;
    }

    private bool peek_dbreindex()
    {
        return GetLookAheadTokenKind() == TokenId.Dbreindex;
    }

    private bool peek_define_running()
    {
        return AheadIsIdentifier();
    }

    private bool peek_dropcleanbuffers()
    {
        return GetLookAheadTokenKind() == TokenId.Dropcleanbuffers;
    }

    private bool peek_freeproccache()
    {
        return GetLookAheadTokenKind() == TokenId.Freeproccache;
    }

    private bool peek_freesessioncache()
    {
        return GetLookAheadTokenKind() == TokenId.Freesessioncache;
    }

    private bool peek_freesystemcache()
    {
        return GetLookAheadTokenKind() == TokenId.Freesystemcache;
    }

    private bool peek_help()
    {
        return GetLookAheadTokenKind() == TokenId.Help;
    }

    private bool peek_inputbuffer()
    {
        return GetLookAheadTokenKind() == TokenId.Inputbuffer;
    }

    private bool peek_indexdefrag()
    {
        return GetLookAheadTokenKind() == TokenId.Indexdefrag;
    }

    private bool peek_opentran()
    {
        return GetLookAheadTokenKind() == TokenId.Opentran;
    }

    private bool peek_outputbuffer()
    {
        return GetLookAheadTokenKind() == TokenId.Outputbuffer;
    }

    private bool peek_proccache()
    {
        return GetLookAheadTokenKind() == TokenId.Proccache;
    }

    private bool peek_showcontig()
    {
        return GetLookAheadTokenKind() == TokenId.Showcontig;
    }

    private bool peek_show_statistics()
    {
        return GetLookAheadTokenKind() == TokenId.Show_Statistics;
    }

    private bool peek_shrinkdatabase()
    {
        return GetLookAheadTokenKind() == TokenId.Shrinkdatabase;
    }

    private bool peek_shrinkfile()
    {
        return GetLookAheadTokenKind() == TokenId.Shrinkfile;
    }

    private bool peek_sqlperf()
    {
        return GetLookAheadTokenKind() == TokenId.Sqlperf;
    }

    private bool peek_statement_dbcc()
    {
        return GetLookAheadTokenKind() == TokenId.Dbcc;
    }

    private bool peek_traceoff()
    {
        return GetLookAheadTokenKind() == TokenId.Traceoff;
    }

    private bool peek_traceon()
    {
        return GetLookAheadTokenKind() == TokenId.Traceon;
    }

    private bool peek_tracestatus()
    {
        return GetLookAheadTokenKind() == TokenId.Tracestatus;
    }

    private bool peek_updateusage()
    {
        return GetLookAheadTokenKind() == TokenId.Updateusage;
    }

    private bool peek_useroptions()
    {
        return GetLookAheadTokenKind() == TokenId.Useroptions;
    }

    private bool peek_deallocate_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Deallocate;
    }

    private bool peek_declare()
    {
        return GetLookAheadTokenKind() == TokenId.Declare;
    }

    private bool peek_declare_column_definition_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Default;
    }

    private bool peek_declare_column_definition_sequence_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Default;
    }

    private bool peek_delete()
    {
        return GetLookAheadTokenKind() == TokenId.Delete;
    }

    private bool peek_dense_rank()
    {
        return GetLookAheadTokenKind() == TokenId.Dense_Rank;
    }

    private bool peek_deny()
    {
        return GetLookAheadTokenKind() == TokenId.Deny;
    }

    private bool peek_disable()
    {
        return GetLookAheadTokenKind() == TokenId.Disable;
    }

    private bool peek_drop()
    {
        return GetLookAheadTokenKind() == TokenId.Drop;
    }

    private bool peek_drop_aggregate_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Aggregate;
    }

    private bool peek_drop_application_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Application;
    }

    private bool peek_drop_assembly_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Assembly;
    }

    private bool peek_drop_asymmetric_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Asymmetric;
    }

    private bool peek_drop_availability_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Availability;
    }

    private bool peek_drop_broker_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Broker;
    }

    private bool peek_drop_certificate_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Certificate;
    }

    private bool peek_drop_column_encryption_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Encryption;
    }

    private bool peek_drop_column_master_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Master;
    }

    private bool peek_drop_contract_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Contract;
    }

    private bool peek_drop_credential_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Credential;
    }

    private bool peek_drop_cryptographic_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Cryptographic;
    }

    private bool peek_drop_database()
    {
        return GetLookAheadTokenKind() == TokenId.If || AheadIsIdentifier();
    }

    private bool peek_drop_database_audit_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Audit;
    }

    private bool peek_drop_security_key()
    {
        return GetLookAheadTokenKind() == TokenId.Encryption;
    }

    private bool peek_drop_database_scoped()
    {
        return GetLookAheadTokenKind() == TokenId.Scoped;
    }

    private bool peek_drop_default_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Default;
    }

    private bool peek_drop_endpoint_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Endpoint;
    }

    private bool peek_drop_event_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Notification;
    }

    private bool peek_drop_event_session_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Session;
    }

    private bool peek_drop_external()
    {
        return GetLookAheadTokenKind() == TokenId.Data;
    }

    private bool peek_drop_external_file_format_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.File;
    }

    private bool peek_drop_language()
    {
        return GetLookAheadTokenKind() == TokenId.Language;
    }

    private bool peek_drop_library()
    {
        return GetLookAheadTokenKind() == TokenId.Library;
    }

    private bool peek_drop_resource()
    {
        return GetLookAheadTokenKind() == TokenId.Resource;
    }

    private bool peek_drop_table()
    {
        return GetLookAheadTokenKind() == TokenId.Table;
    }

    private bool peek_drop_fulltext()
    {
        return GetLookAheadTokenKind() == TokenId.Catalog;
    }

    private bool peek_drop_fulltext_index()
    {
        return GetLookAheadTokenKind() == TokenId.Index;
    }

    private bool peek_drop_fulltext_stoplist_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Stoplist;
    }

    private bool peek_drop_functions_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Function;
    }

    private bool peek_drop_index_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Index;
    }

    private bool peek_drop_login()
    {
        return GetLookAheadTokenKind() == TokenId.Login;
    }

    private bool peek_drop_master()
    {
        return GetLookAheadTokenKind() == TokenId.Master;
    }

    private bool peek_drop_message_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Message;
    }

    private bool peek_drop_function()
    {
        return GetLookAheadTokenKind() == TokenId.Function;
    }

    private bool peek_drop_schema()
    {
        return GetLookAheadTokenKind() == TokenId.Scheme;
    }

    private bool peek_drop_procedure()
    {
        return GetLookAheadTokenKind() == TokenId.Procedure;
    }

    private bool peek_drop_queue_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Queue;
    }

    private bool peek_drop_remote()
    {
        return GetLookAheadTokenKind() == TokenId.Remote;
    }

    private bool peek_drop_resource_pool()
    {
        return GetLookAheadTokenKind() == TokenId.Resource;
    }

    private bool peek_drop_role()
    {
        return GetLookAheadTokenKind() == TokenId.Role;
    }

    private bool peek_drop_route()
    {
        return GetLookAheadTokenKind() == TokenId.Route;
    }

    private bool peek_drop_rule()
    {
        return GetLookAheadTokenKind() == TokenId.Rule;
    }

    private bool peek_drop_schemaas()
    {
        return GetLookAheadTokenKind() == TokenId.Schema;
    }

    private bool peek_drop_search_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Search;
    }

    private bool peek_drop_security_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Security;
    }

    private bool peek_drop_sensitivity_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Sensitivity;
    }

    private bool peek_drop_sequence()
    {
        return GetLookAheadTokenKind() == TokenId.Sequence;
    }

    private bool peek_drop_server()
    {
        return AheadIsIdentifier();
    }

    private bool peek_drop_server_audit_specification_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Specification;
    }

    private bool peek_drop_server_role()
    {
        return GetLookAheadTokenKind() == TokenId.Role;
    }

    private bool peek_drop_service_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Service;
    }

    private bool peek_drop_signature()
    {
        TokenId temp_123 = GetLookAheadTokenKind();

        return temp_123 == TokenId.Counter || temp_123 == TokenId.Signature;
    }

    private bool peek_drop_statistics()
    {
        return GetLookAheadTokenKind() == TokenId.Statistics;
    }

    private bool peek_drop_symmetric()
    {
        return GetLookAheadTokenKind() == TokenId.Symmetric;
    }

    private bool peek_drop_synonym()
    {
        return GetLookAheadTokenKind() == TokenId.Synonym;
    }

    private bool peek_drop_table_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Table;
    }

    private bool peek_drop_trigger()
    {
        return GetLookAheadTokenKind() == TokenId.Trigger;
    }

    private bool peek_drop_type()
    {
        return GetLookAheadTokenKind() == TokenId.Type;
    }

    private bool peek_drop_user()
    {
        return GetLookAheadTokenKind() == TokenId.User;
    }

    private bool peek_drop_view()
    {
        return GetLookAheadTokenKind() == TokenId.View;
    }

    private bool peek_drop_workload()
    {
        return GetLookAheadTokenKind() == TokenId.Classifier;
    }

    private bool peek_drop_group_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Group;
    }

    private bool peek_drop_xml_schema_collection()
    {
        return GetLookAheadTokenKind() == TokenId.Xml;
    }

    private bool peek_drop_material_seperator()
    {
        return GetLookAheadTokenKind() == TokenId.Enable;
    }

    private bool peek_end()
    {
        return GetLookAheadTokenKind() == TokenId.End;
    }

    private bool peek_filetable_columns()
    {
        TokenId temp_124 = GetLookAheadTokenKind();

        return temp_124 == TokenId.Add || temp_124 == TokenId.Drop;
    }

    private bool peek_execute_module_name()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.LocalVar:
            case TokenId.TempVar:
            case TokenId.Multiplication:
                return true;
            default:
                return AheadIsIdentifier();
        }
    }

    private bool peek_execute_argument()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.HexIntegerLiteral:
            case TokenId.LocalVar:
            case TokenId.MoneyLiteral:
            case TokenId.OpenBrace:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.TempVar:
            case TokenId.Addition:
            case TokenId.BitwiseNot:
            case TokenId.IntegerLiteral:
            case TokenId.Multiplication:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.All:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Default:
            case TokenId.Distinct:
            case TokenId.Not:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
                return true;
            default:
                return AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsLocalVariableAssign() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
        }
    }

    private bool peek_execute()
    {
        TokenId temp_125 = GetLookAheadTokenKind();

        return temp_125 == TokenId.Exec || temp_125 == TokenId.Execute;
    }

    private bool peek_expression()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.HexIntegerLiteral:
            case TokenId.LocalVar:
            case TokenId.MoneyLiteral:
            case TokenId.OpenBrace:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.TempVar:
            case TokenId.Addition:
            case TokenId.BitwiseNot:
            case TokenId.IntegerLiteral:
            case TokenId.Multiplication:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Not:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
                return true;
            default:
                return AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
        }
    }

    private bool peek_expression_primary()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.HexIntegerLiteral:
            case TokenId.LocalVar:
            case TokenId.MoneyLiteral:
            case TokenId.OpenBrace:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.TempVar:
            case TokenId.IntegerLiteral:
            case TokenId.Multiplication:
            case TokenId.RealLiteral:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
                return true;
            default:
                return AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
        }
    }

    private bool peek_expression_or_default()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.HexIntegerLiteral:
            case TokenId.LocalVar:
            case TokenId.MoneyLiteral:
            case TokenId.OpenBrace:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.TempVar:
            case TokenId.Addition:
            case TokenId.BitwiseNot:
            case TokenId.IntegerLiteral:
            case TokenId.Multiplication:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Default:
            case TokenId.Not:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
                return true;
            default:
                return AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
        }
    }

    private bool peek_fetch_direction()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.First:
            case TokenId.Last:
            case TokenId.Next:
            case TokenId.Prior:
                return true;
            default:
                return false;
        }
    }

    private bool peek_fetch()
    {
        return GetLookAheadTokenKind() == TokenId.Fetch;
    }

    private bool peek_file_or_filegroup()
    {
        TokenId temp_126 = GetLookAheadTokenKind();

        return temp_126 == TokenId.File || temp_126 == TokenId.Filegroup;
    }

    private bool peek_filetable_collate_filename()
    {
        return GetLookAheadTokenKind() == TokenId.Filetable_Collate_Filename;
    }

    private bool peek_filetable_directory()
    {
        return GetLookAheadTokenKind() == TokenId.Filetable_Directory;
    }

    private bool peek_filetable_fullpath_unique_constraint_name()
    {
        return GetLookAheadTokenKind() == TokenId.Filetable_Fullpath_Unique_Constraint_Name;
    }

    private bool peek_filetable_primary_key_constraint_name()
    {
        return GetLookAheadTokenKind() == TokenId.Filetable_Primary_Key_Constraint_Name;
    }

    private bool peek_filetable_streamid_unique_constraint_name()
    {
        return GetLookAheadTokenKind() == TokenId.Filetable_Streamid_Unique_Constraint_Name;
    }

    private bool peek_first_value()
    {
        return GetLookAheadTokenKind() == TokenId.First_Value;
    }

    private bool peek_for()
    {
        return GetLookAheadTokenKind() == TokenId.For;
    }

    private bool peek_freetext()
    {
        return GetLookAheadTokenKind() == TokenId.Freetext;
    }

    private bool peek_freetexttable()
    {
        return GetLookAheadTokenKind() == TokenId.Freetexttable;
    }

    private bool peek_from()
    {
        return GetLookAheadTokenKind() == TokenId.From;
    }

    private bool peek_full_object_name()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.LocalVar:
            case TokenId.TempVar:
            case TokenId.Multiplication:
                return true;
            default:
                return AheadIsIdentifier();
        }
    }

    private bool peek_function_call()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.LocalVar:
            case TokenId.TempVar:
            case TokenId.Multiplication:
            case TokenId.Coalesce:
            case TokenId.Left:
            case TokenId.Nullif:
            case TokenId.Right:
                return true;
            default:
                return AheadIsTokenSequence(TokenId.Colon, TokenId.Colon) || AheadIsTokenSequence(TokenId.Identifier, TokenId.Colon) || AheadIsIdentifier() || AheadIsDataTypeName() && AheadTwoIs(TokenId.OpenParen);
        }
    }

    private bool peek_get()
    {
        return GetLookAheadTokenKind() == TokenId.Get;
    }

    private bool peek_goto()
    {
        return GetLookAheadTokenKind() == TokenId.Goto;
    }

    private bool peek_grant()
    {
        return GetLookAheadTokenKind() == TokenId.Grant;
    }

    private bool peek_grouping_or_cube_or_rollup()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.HexIntegerLiteral:
            case TokenId.LocalVar:
            case TokenId.MoneyLiteral:
            case TokenId.OpenBrace:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.TempVar:
            case TokenId.Addition:
            case TokenId.BitwiseNot:
            case TokenId.IntegerLiteral:
            case TokenId.Multiplication:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Not:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
            case TokenId.Cube:
            case TokenId.Grouping:
            case TokenId.Rollup:
                return true;
            default:
                return AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
        }
    }

    private bool peek_grouping_sets()
    {
        return GetLookAheadTokenKind() == TokenId.Grouping;
    }

    private bool peek_grouping_set_item()
    {
        switch (GetLookAheadTokenKind())
        {
            case TokenId.Dot:
            case TokenId.HexIntegerLiteral:
            case TokenId.LocalVar:
            case TokenId.MoneyLiteral:
            case TokenId.OpenBrace:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.TempVar:
            case TokenId.Addition:
            case TokenId.BitwiseNot:
            case TokenId.IntegerLiteral:
            case TokenId.Multiplication:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Current_Timestamp:
            case TokenId.Current_User:
            case TokenId.Not:
            case TokenId.Null:
            case TokenId.Session_User:
            case TokenId.System_User:
            case TokenId.User:
                return true;
            default:
                return AheadIsIdentifier() || AheadIsTableFunctionCall() || AheadIsExpressionStart() || AheadIsStatementKeyword() || AheadIsRankingFunctionCall();
        }
    }
}
