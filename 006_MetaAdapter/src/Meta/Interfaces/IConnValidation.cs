/*
 * Lets a connection type check its settings and then open a test connection through default
 * interface methods. Implementers supply only the two protected internal checks. Validate runs the
 * parameter check and, only if it passes, runs the connection check on a pool thread. Both public
 * wrappers turn any exception into a failed Result, so callers always get a Result rather than an
 * exception. The static helpers collect failure messages in a StringBuilder and turn that builder,
 * or a FluentValidation result, into a single Result.
 */
using Util;
using System.Text;
using Meta.Validators.Extensions;
using FluentValidation;
using FluentValidation.Results;
using Util.Extensions;

namespace Meta.Interfaces
{
	/// <summary>
	/// Validate parameters (e.g. server name, login etc)
	/// Validate connection (e.g. database open with above params)
	/// </summary>
	public interface IConnValidation
	{
		/// <summary>
		/// Verify connection parameters correctness (host, port, login and others)
		/// </summary>
		/// <param name="side">Which side are we dealing about</param>
		/// <returns>Result</returns>
		protected internal Result ValidateParametersInternal(ConnectionSide side);

		/// <summary>
		/// Verify database connection
		/// </summary>
		/// <param name="side">Which side are we dealing about</param>
		/// <returns>Task result</returns>
		protected internal Task<Result> ValidateConnectionInternal(ConnectionSide side);

		/// <inheritdoc cref="ValidateConnectionInternal"/>
		public Task<Result> Validate(ConnectionSide side, bool ignoreParamValidation = false)
		{
			// Setting ignoreParamValidation skips straight to the connection check by starting
			// from a successful result.
			var result = ignoreParamValidation ? Result.Successful : ValidateParameters( side );
			// A failed parameter check comes back as a completed task, and no connection is
			// attempted.
			return result.IsSuccess ? ValidateConnection( side ) : result.ToTask();
		} // Validate()


		/// <summary>
		/// <see cref="ValidateParametersInternal"/>
		/// </summary>
		/// <param name="side">Connection to validate</param>
		/// <returns>Result</returns>
		public Result ValidateParameters(ConnectionSide side)
		{
			// Any exception from the implementer becomes a failed Result whose message is a fixed
			// prefix plus the exception report.
			try
			{
				return ValidateParametersInternal( side );
			}
			catch ( Exception ex )
			{
				var ocurred = StringResolver.GetString( 1332271724 ) + ex.ToReport( false );
				return Result.Failure( ocurred , StringResolver.GetString( 1332271630 ) );
			}
		} // ValidateParameters()


		/// <summary>
		/// <see cref="ValidateConnectionInternal"/> run in background, failures are returned as result
		/// </summary>
		/// <param name="side">Connection to validate</param>
		/// <returns>Result</returns>
		public async Task<Result> ValidateConnection(ConnectionSide side)
		{
			// Task.Run unwraps the implementer's Task<Result>, so code before its first await also
			// runs off the caller's thread. Exceptions thrown either synchronously or by the
			// awaited task reach the catch.
			try
			{
				// actual validation on async side
				return await Task.Run( ( ) => ValidateConnectionInternal( side ) );
			}
			catch ( Exception ex )
			{
				var ocurred = StringResolver.GetString( 1332271724 ) + ex.ToReport( false );
				// Unlike ValidateParameters, this keeps the exception object itself in the
				// failure.
				return Result.Failure( ex , ocurred );
			}
		} // ValidateConnection()


		#region Static methods
		/// <summary>
		/// Make failed parameter required validation message
		/// </summary>
		/// <param name="message">Message to display</param>
		/// <param name="ex">Captured exception</param>
		/// <returns>Result</returns>
		public static Result ReturnError(string message , Exception? ex = null)
		{
			// When ex is given, the failure is built from the exception and message is not passed
			// on. Both branches use the same resolved second string.
			return ex == null ? Result.Failure( message , StringResolver.GetString( 1332271639 ) ) : Result.Failure( ex , StringResolver.GetString( 1332271639 ) );
		} // ReturnError()


		/// <summary>
		/// Only failed result is appended as plain text
		/// </summary>
		/// <param name="sb">String builder mutable reference</param>
		/// <param name="item">Result item</param>
		public static void AppendValidation(StringBuilder sb , Result item)
		{
			// Null or successful items add nothing, and each failure goes on its own line.
			if ( item?.IsFailure == true )
				sb.AppendLine( item.Message );
		} // AppendValidation()


		/// <summary>
		/// Returns result from builder
		/// </summary>
		/// <param name="sb">String builder</param>
		/// <returns>Result</returns>
		public static Result AsResult(StringBuilder sb)
		{
			return Result.FromMessage( sb );
		} // AsResult()


		/// <summary>
		/// FluentValidation errors are flattened through ToStringBuilder and then follow the same
		/// path as the StringBuilder overload.
		/// </summary>
		public static Result AsResult(ValidationResult item)
		{
			return Result.FromMessage( item.ToStringBuilder() );
		} // AsResult()
		#endregion
	} // IConnValidation
} // Meta.Interfaces
