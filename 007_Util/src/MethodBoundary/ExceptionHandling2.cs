/*
 * When a woven method throws, OnException optionally logs the exception and applies FlowBehavior.
 * Under Continue it swaps in a fallback result, and OnExit turns faulted Task<bool> results into
 * false.
 */
using MethodBoundaryAspect.Fody.Attributes;

using System;
using System.Threading.Tasks;

namespace Util.MethodBoundary;

public class ExceptionHandling2 : OnMethodBoundaryAspect {
	private static readonly Type VoidType = typeof(void);
	private static readonly Type TaskType = typeof(Task);

	public bool LogException { get; set; } = true;

	public FlowBehavior FlowBehavior { get; set; } = FlowBehavior.Return;

	public override void OnException(MethodExecutionArgs args) {
		args.FlowBehavior = FlowBehavior;
		if (LogException) {
			Helper.DebugLog(args.Exception);
		}

		if (FlowBehavior != FlowBehavior.Continue) {
			return;
		}

		var returnType = (args.Method as System.Reflection.MethodInfo)
		   ?.ReturnType;

		// Checks the current return value first: Task<bool> gives a task of false, Task<ResultTuple>
		// a task of a failure holding the exception, and other tasks a faulted task of the declared
		// type. Otherwise a non-void value type gets its default instance (int gives 0), a declared
		// plain Task gets a completed task, and anything else gets null.
		args.ReturnValue = args.ReturnValue switch {
			Task<bool> _ => Task.FromResult(false),
			Task<ResultTuple> _ => ResultTuple.FailureTask(
				args.Exception,
				nameof(ResultTuple)),
			Task _ => FaultedTask(returnType, args.Exception),
			_ => returnType is { IsValueType: true } && returnType != VoidType
				? Activator
				   .CreateInstance(returnType)
				: returnType == TaskType
					? Task.CompletedTask
					: null,
		};
	}

	private static Task FaultedTask(Type taskType, Exception exception) {
		if (taskType is not { IsGenericType: true }
		    || taskType.GetGenericTypeDefinition() != typeof(Task<>)) {
			return Task.FromException(exception);
		}

		var sourceType = typeof(TaskCompletionSource<>)
		   .MakeGenericType(taskType.GetGenericArguments()[0]);
		var source = Activator.CreateInstance(sourceType);
		sourceType.GetMethod("SetException", new[] { typeof(Exception) })!
		   .Invoke(source, new object[] { exception });
		return (Task)sourceType.GetProperty("Task")!.GetValue(source)!;
	}

	public override void OnExit(MethodExecutionArgs args) {
		if (FlowBehavior != FlowBehavior.Continue) {
			return;
		}

		args.ReturnValue = args.ReturnValue is Task<bool> foo
			? foo.ContinueWith(a => !a.IsFaulted && a.Result)
			: args.ReturnValue;
	}
}
