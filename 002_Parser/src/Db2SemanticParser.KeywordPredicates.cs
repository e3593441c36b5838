/*
 * Decides which DB2 grammar branch applies by testing the id of the current token against fixed
 * sets of token kinds, each method returning a bool. Single-keyword checks compare CurrentTokenId
 * with one TokenId. Set checks use a switch whose cases fall through to a shared return true. The
 * expression-start family adds a fallback after the switch: it tries LookAheadSequence with Exists
 * then OpenParen, then IsNonReservedWord, then IsTypeStart, and stops at the first that returns
 * true. The methods share no fields, so each answer depends only on the parser's token position at
 * the moment of the call and on the helpers it calls.
 */
using System;
using System.Runtime.CompilerServices;
using Parser.Base;
using Parser.Db2;

internal sealed partial class Db2SemanticParser : BaseSemantic
{
    /// <summary>
    /// True when the current token is one of sixteen keywords accepted as the start of an alter
    /// option, such as Add, Drop, Rename or Pctfree. Any other token, an identifier included, gives
    /// false because the default branch has no fallback. Not is in the set, so a clause opening
    /// with Not passes on this token alone.
    /// </summary>
    private bool IsAlterOptionKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Activate:
            case TokenId.Alter:
            case TokenId.Data:
            case TokenId.Drop:
            case TokenId.Locksize:
            case TokenId.Not:
            case TokenId.Rename:
            case TokenId.Volatile:
            case TokenId.Add:
            case TokenId.Append:
            case TokenId.Attach:
            case TokenId.Compress:
            case TokenId.Deactivate:
            case TokenId.Detach:
            case TokenId.Log:
            case TokenId.Pctfree:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Accepts a Colon, a plain or quoted Identifier, or a Multiplication token. The last case
    /// separates this set from IsPlainIdentifier, so a lone star passes here but not there.
    /// </summary>
    private bool IsIdentifierOrWildcard() {
        switch (CurrentTokenId()) {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
            case TokenId.Multiplication:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Passes straight through to IsNonReservedWord, so for every token its answer is exactly that
    /// helper's answer.
    /// </summary>
    private bool IsOptionalNonReservedWord() {
        return IsNonReservedWord();
    }

    /// <summary>
    /// True only for the Any token; no other token has a fallback here.
    /// </summary>
    private bool IsAnyKeyword() {
        return CurrentTokenId() == TokenId.Any;
    }

    /// <summary>
    /// Also a direct pass-through to IsNonReservedWord, giving the same result as
    /// IsOptionalNonReservedWord for every token.
    /// </summary>
    private bool IsOptionalNonReservedWordAlt() {
        return IsNonReservedWord();
    }

    /// <summary>
    /// Accepts Colon, Identifier or QuotedIdentifier, with no wildcard and no fallback. Any keyword
    /// token id therefore yields false here, unlike the checks that fall back to IsNonReservedWord.
    /// </summary>
    private bool IsPlainIdentifier() {
        switch (CurrentTokenId()) {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Works in two stages. The switch accepts literals, an opening parenthesis, a unary Addition
    /// or Subtraction sign, Case and Null at once. Any other token reaches the default branch,
    /// where the three fallbacks are tried left to right and short-circuit. For example, Exists
    /// passes only when LookAheadSequence accepts Exists followed by OpenParen; otherwise the
    /// result depends on IsNonReservedWord and then IsTypeStart. Not and Maxvalue are absent from
    /// the switch, so they also rely on the fallbacks.
    /// </summary>
    private bool IsExpressionStart() {
        switch (CurrentTokenId()) {
            case TokenId.HexIntegerLiteral:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.Addition:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Null:
                return true;
            default:
                return LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart();
        }
    }

    /// <summary>
    /// Matches only the Ending and Starting tokens; every other token, identifiers included, gives
    /// false.
    /// </summary>
    private bool IsBlockBoundary() {
        switch (CurrentTokenId()) {
            case TokenId.Ending:
            case TokenId.Starting:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Same shape as IsExpressionStart, with Maxvalue, Minvalue and Not added to the direct cases,
    /// so those three succeed without calling any fallback. For Minvalue, the switch returns true
    /// before LookAheadSequence, IsNonReservedWord or IsTypeStart runs.
    /// </summary>
    private bool IsValueExpressionStart() {
        switch (CurrentTokenId()) {
            case TokenId.HexIntegerLiteral:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.Addition:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Maxvalue:
            case TokenId.Minvalue:
            case TokenId.Not:
            case TokenId.Null:
                return true;
            default:
                return LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart();
        }
    }

    private bool IsCallKeyword() {
        return CurrentTokenId() == TokenId.Call;
    }

    private bool IsCaseKeyword() {
        return CurrentTokenId() == TokenId.Case;
    }

    /// <summary>
    /// Tests the same token as IsCaseKeyword, Case, and returns the same result for every input.
    /// </summary>
    private bool IsCaseExpressionStart() {
        return CurrentTokenId() == TokenId.Case;
    }

    private bool IsWhenKeyword() {
        return CurrentTokenId() == TokenId.When;
    }

    private bool IsCcsidKeyword() {
        return CurrentTokenId() == TokenId.Ccsid;
    }

    private bool IsOpenParen() {
        return CurrentTokenId() == TokenId.OpenParen;
    }

    private bool IsCloseKeyword() {
        return CurrentTokenId() == TokenId.Close;
    }

    private bool IsUnnestKeyword() {
        return CurrentTokenId() == TokenId.Unnest;
    }

    /// <summary>
    /// Same three-token set as IsPlainIdentifier: Colon, Identifier and QuotedIdentifier, with
    /// false for everything else.
    /// </summary>
    private bool IsNameToken() {
        switch (CurrentTokenId()) {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Identical set and result to IsNameToken and IsPlainIdentifier.
    /// </summary>
    private bool IsSimpleNameToken() {
        switch (CurrentTokenId()) {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Column and Row succeed directly. Any other token is judged by IsNonReservedWord, so this is
    /// true whenever that helper is, whatever the token.
    /// </summary>
    private bool IsColumnOrRowKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Column:
            case TokenId.Row:
                return true;
            default:
                return IsNonReservedWord();
        }
    }

    private bool IsCommentKeyword() {
        return CurrentTokenId() == TokenId.Comment;
    }

    private bool IsCommitKeyword() {
        return CurrentTokenId() == TokenId.Commit;
    }

    /// <summary>
    /// Lists the statement-opening tokens, each returning true, including OpenParen, Case, For, Go,
    /// Values and With. Any other token needs two conditions in the default branch:
    /// IsNonReservedWord must hold and IsSecondTokenId must report Colon. Because &amp;&amp;
    /// short-circuits, IsSecondTokenId is consulted only after IsNonReservedWord succeeds. An
    /// unlisted token followed by a Colon therefore passes only if IsNonReservedWord accepts it,
    /// and a token that helper rejects fails whatever follows.
    /// </summary>
    private bool IsStatementStart() {
        switch (CurrentTokenId()) {
            case TokenId.OpenParen:
                return true;
            case TokenId.Alter:
                return true;
            case TokenId.Begin:
                return true;
            case TokenId.Call:
                return true;
            case TokenId.Case:
                return true;
            case TokenId.Close:
                return true;
            case TokenId.Comment:
                return true;
            case TokenId.Commit:
                return true;
            case TokenId.Connect:
                return true;
            case TokenId.Create:
                return true;
            case TokenId.Declare:
                return true;
            case TokenId.Delete:
                return true;
            case TokenId.Describe:
                return true;
            case TokenId.Disconnect:
                return true;
            case TokenId.Drop:
                return true;
            case TokenId.Execute:
                return true;
            case TokenId.Fetch:
                return true;
            case TokenId.For:
                return true;
            case TokenId.Get:
                return true;
            case TokenId.Go:
                return true;
            case TokenId.Goto:
                return true;
            case TokenId.Grant:
                return true;
            case TokenId.If:
                return true;
            case TokenId.Insert:
                return true;
            case TokenId.Iterate:
                return true;
            case TokenId.Leave:
                return true;
            case TokenId.Lock:
                return true;
            case TokenId.Loop:
                return true;
            case TokenId.Merge:
                return true;
            case TokenId.Open:
                return true;
            case TokenId.Prepare:
                return true;
            case TokenId.Release:
                return true;
            case TokenId.Rename:
                return true;
            case TokenId.Repeat:
                return true;
            case TokenId.Resignal:
                return true;
            case TokenId.Return:
                return true;
            case TokenId.Revoke:
                return true;
            case TokenId.Rollback:
                return true;
            case TokenId.Savepoint:
                return true;
            case TokenId.Select:
                return true;
            case TokenId.Set:
                return true;
            case TokenId.Signal:
                return true;
            case TokenId.Truncate:
                return true;
            case TokenId.Update:
                return true;
            case TokenId.Values:
                return true;
            case TokenId.While:
                return true;
            case TokenId.With:
                return true;
            case TokenId.Terminate:
                return true;
            case TokenId.Transfer:
                return true;
            default:
                return IsNonReservedWord() && IsSecondTokenId(TokenId.Colon);
        }
    }

    private bool IsBeginKeyword() {
        return CurrentTokenId() == TokenId.Begin;
    }

    private bool IsCompressKeyword() {
        return CurrentTokenId() == TokenId.Compress;
    }

    private bool IsConnectKeyword() {
        return CurrentTokenId() == TokenId.Connect;
    }

    /// <summary>
    /// Checks Connect, exactly like IsConnectKeyword.
    /// </summary>
    private bool IsConnectStatementKeyword() {
        return CurrentTokenId() == TokenId.Connect;
    }

    /// <summary>
    /// Accepts Disable, Enable, Not and Enforced. Because Not is in the set, a clause written with
    /// a leading Not passes on its first token, and the tokens after it are not examined here.
    /// </summary>
    private bool IsEnforcementOption() {
        switch (CurrentTokenId()) {
            case TokenId.Disable:
            case TokenId.Enable:
            case TokenId.Not:
            case TokenId.Enforced:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Same four-token set and result as IsEnforcementOption.
    /// </summary>
    private bool IsEnforcementOptionAlt() {
        switch (CurrentTokenId()) {
            case TokenId.Disable:
            case TokenId.Enable:
            case TokenId.Not:
            case TokenId.Enforced:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Same four-token set and result as IsEnforcementOption and IsEnforcementOptionAlt.
    /// </summary>
    private bool IsEnforcementState() {
        switch (CurrentTokenId()) {
            case TokenId.Disable:
            case TokenId.Enable:
            case TokenId.Not:
            case TokenId.Enforced:
                return true;
            default:
                return false;
        }
    }

    private bool IsReturnKeyword() {
        return CurrentTokenId() == TokenId.Return;
    }

    /// <summary>
    /// As passes directly; for any other token the result is whatever IsNonReservedWord returns.
    /// </summary>
    private bool IsAsOrName() {
        switch (CurrentTokenId()) {
            case TokenId.As:
                return true;
            default:
                return IsNonReservedWord();
        }
    }

    private bool IsCreateKeyword() {
        return CurrentTokenId() == TokenId.Create;
    }

    private bool IsFunctionKeyword() {
        return CurrentTokenId() == TokenId.Function;
    }

    /// <summary>
    /// Index or Unique, each with its own return. There is no fallback, so all other tokens give
    /// false.
    /// </summary>
    private bool IsIndexOrUniqueKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Index:
                return true;
            case TokenId.Unique:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Like IsSimpleExpressionStart, with Business_Time as an extra direct case; Not is also direct
    /// here. A Business_Time token returns true in the switch without consulting LookAheadSequence
    /// or the other fallbacks.
    /// </summary>
    private bool IsBusinessTimeExpressionStart() {
        switch (CurrentTokenId()) {
            case TokenId.HexIntegerLiteral:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.Addition:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Not:
            case TokenId.Null:
            case TokenId.Business_Time:
                return true;
            default:
                return LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart();
        }
    }

    /// <summary>
    /// Accepts seventeen table-option tokens, among them In, Not, Partitioned, Compress and
    /// Pctfree. There is no fallback, so an identifier yields false. Compress and Pctfree also
    /// appear in IsAlterOptionKeyword, so either check accepts them.
    /// </summary>
    private bool IsTableOptionKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Allow:
            case TokenId.Cluster:
            case TokenId.Collect:
            case TokenId.Disallow:
            case TokenId.In:
            case TokenId.Not:
            case TokenId.Partitioned:
            case TokenId.Compress:
            case TokenId.Exclude:
            case TokenId.Extend:
            case TokenId.Generate:
            case TokenId.Include:
            case TokenId.Level2:
            case TokenId.Minpctused:
            case TokenId.Page:
            case TokenId.Pctfree:
            case TokenId.Specification:
                return true;
            default:
                return false;
        }
    }

    private bool IsNicknameKeyword() {
        return CurrentTokenId() == TokenId.Nickname;
    }

    private bool IsProcedureKeyword() {
        return CurrentTokenId() == TokenId.Procedure;
    }

    private bool IsRoleKeyword() {
        return CurrentTokenId() == TokenId.Role;
    }

    private bool IsSchemaKeyword() {
        return CurrentTokenId() == TokenId.Schema;
    }

    private bool IsSequenceKeyword() {
        return CurrentTokenId() == TokenId.Sequence;
    }

    private bool IsServerKeyword() {
        return CurrentTokenId() == TokenId.Server;
    }

    private bool IsTableKeyword() {
        return CurrentTokenId() == TokenId.Table;
    }

    /// <summary>
    /// True for Data, Excluding or Including and false otherwise. The separate returns behave
    /// exactly like one shared case.
    /// </summary>
    private bool IsIncludeExcludeOrData() {
        switch (CurrentTokenId()) {
            case TokenId.Data:
                return true;
            case TokenId.Excluding:
                return true;
            case TokenId.Including:
                return true;
            default:
                return false;
        }
    }

    private bool IsTriggerKeyword() {
        return CurrentTokenId() == TokenId.Trigger;
    }

    private bool IsTypeKeyword() {
        return CurrentTokenId() == TokenId.Type;
    }

    /// <summary>
    /// Accepts nine type-option tokens, including With, Without, Not, Mode and Cast. With is also
    /// tested by IsWithKeyword, so on a With token both predicates return true.
    /// </summary>
    private bool IsTypeOptionKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Cast:
            case TokenId.Final:
            case TokenId.Mode:
            case TokenId.Not:
            case TokenId.Ref:
            case TokenId.With:
            case TokenId.Without:
            case TokenId.Inline:
            case TokenId.Instantiable:
                return true;
            default:
                return false;
        }
    }

    private bool IsUserKeyword() {
        return CurrentTokenId() == TokenId.User;
    }

    private bool IsVariableKeyword() {
        return CurrentTokenId() == TokenId.Variable;
    }

    private bool IsViewKeyword() {
        return CurrentTokenId() == TokenId.View;
    }

    private bool IsWithKeyword() {
        return CurrentTokenId() == TokenId.With;
    }

    private bool IsWrapperKeyword() {
        return CurrentTokenId() == TokenId.Wrapper;
    }

    /// <summary>
    /// Another direct pass-through to IsNonReservedWord with no extra condition.
    /// </summary>
    private bool IsNonReservedWordMatch() {
        return IsNonReservedWord();
    }

    private bool IsDataKeyword() {
        return CurrentTokenId() == TokenId.Data;
    }

    /// <summary>
    /// True for Final, New or Old. Final also appears in IsTypeOptionKeyword, so that token
    /// satisfies both predicates.
    /// </summary>
    private bool IsTransitionVariableKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Final:
                return true;
            case TokenId.New:
                return true;
            case TokenId.Old:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Colon, Identifier and QuotedIdentifier are accepted alongside the built-in type keywords
    /// from Bigint to Xml, so a user-chosen name passes as readily as Integer or Varchar. There is
    /// no fallback, so a token outside this list, for example Any, returns false.
    /// </summary>
    private bool IsDataTypeKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
            case TokenId.Bigint:
            case TokenId.Binary:
            case TokenId.Blob:
            case TokenId.Boolean:
            case TokenId.Char:
            case TokenId.Character:
            case TokenId.Clob:
            case TokenId.Date:
            case TokenId.Dec:
            case TokenId.Decimal:
            case TokenId.Double:
            case TokenId.Float:
            case TokenId.Graphic:
            case TokenId.Int:
            case TokenId.Integer:
            case TokenId.National:
            case TokenId.Nchar:
            case TokenId.Numeric:
            case TokenId.Real:
            case TokenId.Smallint:
            case TokenId.Time:
            case TokenId.Timestamp:
            case TokenId.Varchar:
            case TokenId.Dbclob:
            case TokenId.Num:
            case TokenId.Nvarchar:
            case TokenId.Vargraphic:
            case TokenId.Xml:
                return true;
            default:
                return false;
        }
    }

    private bool IsDeclareKeyword() {
        return CurrentTokenId() == TokenId.Declare;
    }

    /// <summary>
    /// The case matches Default. For every other token, the default branch reads CurrentTokenId a
    /// second time and compares it with With, so the result is true for exactly those two tokens.
    /// </summary>
    private bool IsDefaultOrWithKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Default:
                return true;
            default:
                return CurrentTokenId() == TokenId.With;
        }
    }

    private bool IsDeleteKeyword() {
        return CurrentTokenId() == TokenId.Delete;
    }

    /// <summary>
    /// Same test as IsOpenParen, true only for OpenParen.
    /// </summary>
    private bool IsParenthesisOpen() {
        return CurrentTokenId() == TokenId.OpenParen;
    }

    private bool IsDescribeKeyword() {
        return CurrentTokenId() == TokenId.Describe;
    }

    private bool IsDisconnectKeyword() {
        return CurrentTokenId() == TokenId.Disconnect;
    }

    private bool IsDistributeKeyword() {
        return CurrentTokenId() == TokenId.Distribute;
    }

    private bool IsDropKeyword() {
        return CurrentTokenId() == TokenId.Drop;
    }

    /// <summary>
    /// Accepts the singular and plural forms of seven units, from Microsecond to Year, fourteen
    /// tokens in all; anything else gives false.
    /// </summary>
    private bool IsDurationUnitKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Day:
            case TokenId.Days:
            case TokenId.Hour:
            case TokenId.Hours:
            case TokenId.Microsecond:
            case TokenId.Microseconds:
            case TokenId.Minute:
            case TokenId.Minutes:
            case TokenId.Month:
            case TokenId.Months:
            case TokenId.Second:
            case TokenId.Seconds:
            case TokenId.Year:
            case TokenId.Years:
                return true;
            default:
                return false;
        }
    }

    private bool IsElseifKeyword() {
        return CurrentTokenId() == TokenId.Elseif;
    }

    private bool IsEndingKeyword() {
        return CurrentTokenId() == TokenId.Ending;
    }

    /// <summary>
    /// The direct cases add Maxvalue and Minvalue to the basic set of literals, signs, parenthesis,
    /// Case and Null, but leave Not out. Not is therefore accepted only if one of the fallbacks
    /// accepts it.
    /// </summary>
    private bool IsLimitValueStart() {
        switch (CurrentTokenId()) {
            case TokenId.HexIntegerLiteral:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.Addition:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Maxvalue:
            case TokenId.Minvalue:
            case TokenId.Null:
                return true;
            default:
                return LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart();
        }
    }

    private bool IsExecuteKeyword() {
        return CurrentTokenId() == TokenId.Execute;
    }

    private bool IsExistsKeyword() {
        return CurrentTokenId() == TokenId.Exists;
    }

    /// <summary>
    /// Uses the basic set of literals, signs, parenthesis, Case and Null plus Not, then the shared
    /// fallbacks. Its direct cases equal those of IsPredicateOperandStart and IsSearchValueStart.
    /// </summary>
    private bool IsSimpleExpressionStart() {
        switch (CurrentTokenId()) {
            case TokenId.HexIntegerLiteral:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.Addition:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Not:
            case TokenId.Null:
                return true;
            default:
                return LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart();
        }
    }

    /// <summary>
    /// Has a narrower direct set: Addition and Subtraction are absent, so the switch does not
    /// accept a leading sign. For Subtraction, the default branch runs, and the result is true only
    /// if LookAheadSequence, IsNonReservedWord or IsTypeStart returns true for that token.
    /// </summary>
    private bool IsLiteralExpressionStart() {
        switch (CurrentTokenId()) {
            case TokenId.HexIntegerLiteral:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Case:
            case TokenId.Null:
                return true;
            default:
                return LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart();
        }
    }

    /// <summary>
    /// Adds Default and Not to the basic direct set, so Default succeeds at once instead of
    /// depending on the fallbacks.
    /// </summary>
    private bool IsDefaultExpressionStart() {
        switch (CurrentTokenId()) {
            case TokenId.HexIntegerLiteral:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.Addition:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Default:
            case TokenId.Not:
            case TokenId.Null:
                return true;
            default:
                return LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart();
        }
    }

    private bool IsExternalKeyword() {
        return CurrentTokenId() == TokenId.External;
    }

    private bool IsFetchKeyword() {
        return CurrentTokenId() == TokenId.Fetch;
    }

    /// <summary>
    /// Checks Fetch, with the same result as IsFetchKeyword.
    /// </summary>
    private bool IsFetchClauseKeyword() {
        return CurrentTokenId() == TokenId.Fetch;
    }

    private bool IsForeignKeyword() {
        return CurrentTokenId() == TokenId.Foreign;
    }

    private bool IsForKeyword() {
        return CurrentTokenId() == TokenId.For;
    }

    private bool IsFromKeyword() {
        return CurrentTokenId() == TokenId.From;
    }

    /// <summary>
    /// Same four-token set as IsIdentifierOrWildcard: Colon, Identifier, QuotedIdentifier and
    /// Multiplication.
    /// </summary>
    private bool IsNameOrWildcardToken() {
        switch (CurrentTokenId()) {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
            case TokenId.Multiplication:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// True for OpenParen, Select or Values and false otherwise. With is not in the set, so this
    /// returns false on a With token even though IsStatementStart accepts it.
    /// </summary>
    private bool IsQueryStart() {
        switch (CurrentTokenId()) {
            case TokenId.OpenParen:
                return true;
            case TokenId.Select:
                return true;
            case TokenId.Values:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// True only for Function or Specific.
    /// </summary>
    private bool IsRoutineKindKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Function:
                return true;
            case TokenId.Specific:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Combines the name tokens and Multiplication with join and predicate keywords such as Cross,
    /// Inner, Join, Left, Like, Isnull and Tablesample. There is no fallback, so only these
    /// twenty-two tokens return true.
    /// </summary>
    private bool IsTableReferenceKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
            case TokenId.Multiplication:
            case TokenId.Authorization:
            case TokenId.Binary:
            case TokenId.Cross:
            case TokenId.Current_Schema:
            case TokenId.Full:
            case TokenId.Inner:
            case TokenId.Is:
            case TokenId.Isnull:
            case TokenId.Join:
            case TokenId.Left:
            case TokenId.Like:
            case TokenId.Natural:
            case TokenId.Notnull:
            case TokenId.Outer:
            case TokenId.Overlaps:
            case TokenId.Right:
            case TokenId.Similar:
            case TokenId.Tablesample:
                return true;
            default:
                return false;
        }
    }

    private bool IsGeneratedClauseKeyword() {
        return CurrentTokenId() == TokenId.Generated;
    }

    /// <summary>
    /// Tests Generated, exactly as IsGeneratedClauseKeyword does.
    /// </summary>
    private bool IsGeneratedOptionKeyword() {
        return CurrentTokenId() == TokenId.Generated;
    }

    /// <summary>
    /// Direct pass-through to IsNonReservedWord, equal to IsNonReservedWordMatch for every token.
    /// </summary>
    private bool IsNonReservedWordMatchAlt() {
        return IsNonReservedWord();
    }

    private bool IsGetKeyword() {
        return CurrentTokenId() == TokenId.Get;
    }

    private bool IsGotoKeyword() {
        return CurrentTokenId() == TokenId.Goto;
    }

    private bool IsGrantKeyword() {
        return CurrentTokenId() == TokenId.Grant;
    }

    /// <summary>
    /// Accepts Group, Public, Role or User. IsGroupKeyword, IsRoleKeyword and IsUserKeyword each
    /// test one of these tokens alone.
    /// </summary>
    private bool IsGranteeKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Group:
            case TokenId.Public:
            case TokenId.Role:
            case TokenId.User:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// Accepts eight privilege tokens. Alter, Delete, Insert, Select and Update also appear in
    /// IsStatementStart, so the current token alone can satisfy both predicates.
    /// </summary>
    private bool IsPrivilegeKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Alter:
            case TokenId.Delete:
            case TokenId.Index:
            case TokenId.Insert:
            case TokenId.References:
            case TokenId.Select:
            case TokenId.Update:
            case TokenId.Control:
                return true;
            default:
                return false;
        }
    }

    private bool IsGroupKeyword() {
        return CurrentTokenId() == TokenId.Group;
    }

    /// <summary>
    /// Its direct cases and fallbacks match IsSimpleExpressionStart, so both return the same result
    /// for any token.
    /// </summary>
    private bool IsPredicateOperandStart() {
        switch (CurrentTokenId()) {
            case TokenId.HexIntegerLiteral:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.Addition:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Not:
            case TokenId.Null:
                return true;
            default:
                return LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart();
        }
    }

    /// <summary>
    /// Colon, Identifier or QuotedIdentifier only, with no fallback.
    /// </summary>
    private bool IsIdentifierOnlyToken() {
        switch (CurrentTokenId()) {
            case TokenId.Colon:
            case TokenId.Identifier:
            case TokenId.QuotedIdentifier:
                return true;
            default:
                return false;
        }
    }

    /// <summary>
    /// True only for Restart or Set; other tokens give false.
    /// </summary>
    private bool IsRestartOrSetKeyword() {
        switch (CurrentTokenId()) {
            case TokenId.Restart:
            case TokenId.Set:
                return true;
            default:
                return false;
        }
    }

    private bool IsIfKeyword() {
        return CurrentTokenId() == TokenId.If;
    }

    private bool IsImplementationKeyword() {
        return CurrentTokenId() == TokenId.Implementation;
    }

    /// <summary>
    /// Same direct set and fallbacks as IsPredicateOperandStart, so the two give equal results for
    /// every token.
    /// </summary>
    private bool IsSearchValueStart() {
        switch (CurrentTokenId()) {
            case TokenId.HexIntegerLiteral:
            case TokenId.OpenParen:
            case TokenId.StringLiteral:
            case TokenId.Addition:
            case TokenId.IntegerLiteral:
            case TokenId.RealLiteral:
            case TokenId.Subtraction:
            case TokenId.Case:
            case TokenId.Not:
            case TokenId.Null:
                return true;
            default:
                return LookAheadSequence(new[] { TokenId.Exists, TokenId.OpenParen }) || IsNonReservedWord() || IsTypeStart();
        }
    }

    /// <summary>
    /// True only for Insert, which IsStatementStart and IsPrivilegeKeyword also accept.
    /// </summary>
    private bool IsInsertKeyword() {
        return CurrentTokenId() == TokenId.Insert;
    }
}
