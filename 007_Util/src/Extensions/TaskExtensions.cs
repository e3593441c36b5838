/*
 * Extensions that let callers await a possibly null Task, attach fault handlers without awaiting,
 * block synchronously on a task, and turn a task's outcome into a bool or Result. The
 * fire-and-forget methods only register OnlyOnFaulted continuations and return at once, while
 * RunSync blocks the caller until the task ends.
 */
using System.Diagnostics;

namespace Util.Extensions;

/// <summary>
/// Task 拓展
/// </summary>
[DebuggerStepThrough]
public static class TaskExtensions {
    /// <summary>
    /// 解决异步方法为空时，返回 Task 的限制
    /// <para>如果任务为空将返回空的任务，如果任务不为空将继续执行</para>
    /// </summary>
    /// <param name="task">线程任务</param>
    public static Task ForAwait(this Task task) {
        // A null task becomes an already completed one, so awaiting an optional async call is
        // always valid.
        return task ?? Task.CompletedTask;
    }

    /// <summary>
    /// 解决异步方法为空时，返回 Task 的限制
    /// <para>如果任务为空将返回空的任务，如果任务不为空将继续执行</para>
    /// </summary>
    /// <typeparam name="T">任务类型参数</typeparam>
    /// <param name="task">线程任务</param>
    /// <param name="defaultValue">任务默认值</param>
    public static Task<T> ForAwait<T>( this Task<T> task,T defaultValue=default) {
        // For a null task the awaited value is defaultValue, e.g. ForAwait(null, 5) completes with
        // 5.
        return task ?? Task.FromResult(defaultValue);
    }

    /// <summary>
    /// 线程任务抛出异常
    /// </summary>
    /// <param name="task">任务</param>
    /// <param name="onError">异常时处理程序</param>
    public static void RunAndForget(this Task task, Action<Exception> onError) {
        // The continuation runs only if the task faults and passes its AggregateException to
        // onError; a null task registers nothing.
        task?.ContinueWith(a => onError?.Invoke(a.Exception),
                TaskContinuationOptions.OnlyOnFaulted).ConfigureAwait(false);
    }

    /// <summary>
    /// 任务发生异常时，引发这个异常
    /// </summary>
    /// <param name="task">任务</param>
    /// <param name="throwError">是否抛出异常</param>
    public static void RunAndForget(this Task task, bool throwError) {
        // On a fault the continuation reads the task's AggregateException and, when throwError is
        // true, rethrows it inside the continuation task; the call returns at once either way.
        task?.ContinueWith(a => {
                    var ex = a?.Exception ?? new Exception("异常");
                    if (throwError) throw ex;
                },
                TaskContinuationOptions.OnlyOnFaulted).ConfigureAwait(false);
    }

    /// <summary>
    /// 不等待任务完成，直接返回
    /// </summary>
    /// <param name="task">任务</param>
    public static void RunAndForget(this Task task)
    {
            task?.ConfigureAwait(false);
    }

    /// <summary>
    /// 任务发生异常时，执行异常处理程序
    /// </summary>
    /// <param name="task">异步方法</param>
    /// <param name="onError">异常时处理程序</param>
    public static void RunAndWait(this Task task, Action<Task> onError = null) {
        // Neither branch blocks: a fault-only continuation is registered and the method returns. A
        // null task throws here, since ContinueWith is called on it directly.
        if (onError == null) {
            task.ContinueWith( a => { },TaskContinuationOptions.OnlyOnFaulted);
            return;
        }
        task.ContinueWith(onError, TaskContinuationOptions.OnlyOnFaulted);
    }

    /// <summary>
    /// 线程同步方法
    /// </summary>
    /// <typeparam name="T">任务类型参数</typeparam>
    /// <param name="task">异步方法</param>
    public static T RunSync<T>( this Task<T> task ) {
        // Awaiting inside Task.Run avoids capturing the caller's SynchronizationContext; GetResult
        // then blocks and rethrows the task's first exception unwrapped.
        return Task.Run(async () => await task).GetAwaiter().GetResult();
    }

    /// <summary>
    /// 线程同步方法
    /// </summary>
    /// <param name="task">异步方法</param>
    public static void RunSync( this Task task) {
        Task
            .Run(async () => await task)
            .GetAwaiter()
            .GetResult();
    }

    /// <summary>
    /// 作为异步线程运行
    /// </summary>
    /// <param name="task">异步方法</param>
    /// <param name="token">取消令牌</param>
    public static Task Cancellation( this Task task, CancellationToken token ) {
        // Task.Run unwraps the returned task; the token only prevents the delegate from starting
        // if it is already cancelled.
        return Task.Run(() => task, token);
    }

    /// <summary>
    /// 获取是否设置成功，如果引发取消异常，则返回 false
    /// </summary>
    /// <param name="task">异步方法</param>
    public static async Task<bool> TryAwait(this Task task) {
        // Only OperationCanceledException and its subtypes map to false; any other exception
        // propagates.
        try {
            await task;
            return true;
        }
        catch (OperationCanceledException) {
            return false;
        }
    }

    /// <summary>
    /// 尝试执行任务
    /// </summary>
    /// <param name="task">异步任务</param>
    /// <param name="taskName">任务名</param>
    public static async Task<Result> TryTask(this Task task, string taskName) {
        try {
            await task;
            return Result.Successful;
        }
        catch (Exception ex) {
            // The message is taskName, a newline, then the exception report text.
            var message = $"{taskName}:{Environment.NewLine}{ex.ToReport()}";
            return Result.Failure(message, ErrorCode.Console);
        }
    }
}
