/*
 * Extension members for sequences, where a null sequence acts as an empty one throughout. The
 * filtering members and AsIterated are lazy iterators, so nothing runs until the result is
 * enumerated. The ForEach family runs eagerly, then hands back the original sequence so calls can
 * chain. A lazy source is therefore enumerated again by whoever reads that result.
 */
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;

namespace Util.Extensions;

[DebuggerStepThrough]
public static class IEnumerableExtensions {
    extension<T>(IEnumerable<T>? items) {
        /// <summary>
        /// 筛选匹配所有谓词函数的项
        /// </summary>
        /// <param name="predicates">谓词函数</param>
        /// <returns>匹配的项</returns>
        public IEnumerable<T> FindAll(params Predicate<T>[] predicates) {
            // A null source yields nothing. Each item must pass every predicate. With no
            // predicates, result stays true, so every item is yielded.
            if (items == null) {
                yield break;
            }

            foreach (var item in items) {
                var result = true;

                // Stops at the first failing predicate, so the later predicates are not called for
                // that item.
                foreach (var predicate in predicates) {
                    if (!predicate(item)) {
                        result = false;
                        break;
                    }
                }

                if (!result) {
                    continue;
                }

                yield return item;
            }
        }

        /// <summary>
        /// 筛选匹配任意一个谓词函数的项
        /// </summary>
        /// <param name="predicates">谓词函数</param>
        /// <returns>匹配的项</returns>
        public IEnumerable<T> FindAny(params Predicate<T>[] predicates) {
            if (items == null) {
                yield break;
            }

            // With no predicates, the inner loop never yields, so nothing is returned. This is the
            // reverse of FindAll.
            foreach (var item in items) {
                foreach (var predicate in predicates) {
                    if (!predicate(item)) {
                        continue;
                    }

                    yield return item;
                    // The break yields an item only once, even when several predicates match it.
                    // For example, the value 4 with predicates "even" and "greater than 2" appears
                    // once.
                    break;
                }
            }
        }

        /// <summary>
        /// 忽略null值
        /// </summary>
        public IEnumerable<T> ExceptNull() => items?.Where(v => v != null).Select(v => v!) ?? [];

        /// <summary>
        /// 对集合的每一项执行指定的操作
        /// </summary>
        /// <typeparam name="T">元素类型</typeparam>
        /// <param name="action">要对每一项执行的操作</param>
        /// <returns>迭代后的集合</returns>
        public IEnumerable<T> ForEach(Action<T> action) {
            // Runs at call time, not lazily. The return is the same instance, not a copy.
            if (items != null) {
                foreach (T i in items) {
                    action(i);
                }
            }

            return items ?? [];
        }

        /// <summary>
        /// 异步迭代
        /// </summary>
        public async Task<IEnumerable<T>> ForEachAsync(Func<T, Task> action) {
            if (items != null) {
                // Each action is awaited before the next item is read, so the calls run one at a
                // time, in source order.
                foreach (T i in items) {
                    await action(i);
                }
            }

            return items ?? [];
        }

        /// <summary>
        /// 异步迭代
        /// </summary>
        public async Task<IEnumerable<T>> ForEachAsync(Func<T, ValueTask> action) {
            if (items != null) {
                foreach (T i in items) {
                    await action(i);
                }
            }

            return items ?? [];
        }

        /// <summary>
        /// 多线程迭代集合
        /// </summary>
        /// <typeparam name="T">元素类型</typeparam>
        /// <param name="action">要对每一项执行的操作</param>
        /// <returns>迭代后的集合</returns>
        public IEnumerable<T> ForEachParallel(Action<T> action) {
            if (items != null) {
                // Parallel.ForEach blocks until all actions finish. Call order is not defined, and
                // action must tolerate concurrent calls.
                Parallel.ForEach(items, action);
            }

            return items ?? [];
        }

        /// <summary>
        /// 并行异步迭代
        /// </summary>
        /// <typeparam name="T">元素类型</typeparam>
        /// <param name="action">每一项要执行的异步操作</param>
        /// <returns>迭代后的集合</returns>
        public IEnumerable<T> ForEachParallel(Func<T, Task> action) {
            if (items == null) {
                return [];
            }

            // Each Task from action is waited on, so this returns only once all the asynchronous
            // work has completed, and a fault from any action is rethrown.
            Parallel.ForEach(items, ii => action(ii).GetAwaiter().GetResult());
            return items;
        }

        /// <summary>
        /// 并行异步迭代
        /// </summary>
        /// <param name="action">每一项要执行的异步操作</param>
        /// <returns>迭代后的集合</returns>
        public async Task ForEachParallelAsync(Func<T, Task> action) {
            if (items == null) {
                return;
            }

            // Every action is started before anything is awaited, so the tasks run concurrently.
            // WhenAll faults if any task faults.
            var tasks = new List<Task>();
            foreach (T i in items) {
                tasks.Add(action(i));
            }

            await Task.WhenAll(tasks);
        }

        /// <summary>
        /// 并行异步迭代
        /// </summary>
        /// <typeparam name="T">集合元素类型</typeparam>
        /// <typeparam name="TResult">方法结果项类型</typeparam>
        /// <param name="action">要对每一项执行的操作</param>
        /// <returns>迭代后的集合</returns>
        public async Task<IEnumerable<TResult>> ForEachParallelAsync<TResult>(Func<T, Task<TResult>> action) {
            if (items == null) {
                return [];
            }

            // ToArray starts each task exactly once. Without it, the Select would call action
            // again on each enumeration, once for WhenAll and once for the results.
            var task = items.Select(item => action(item)).ToArray();
            await Task.WhenAll(task);
            // Result does not block here because WhenAll has completed every task. The results
            // keep source order, not completion order.
            return task.Select(v => v.Result);
        }

        /// <summary>
        /// 逐项迭代集合
        /// </summary>
        /// <returns>迭代后的集合</returns>
        public IEnumerable<T> AsIterated() {
            // Returns a new lazy iterator instead of the source instance. Callers therefore cannot
            // cast the result back to the underlying collection type.
            if (items == null) {
                yield break;
            }

            foreach (var item in items) {
                yield return item;
            }
        }
    }
    /// <summary>
    /// AnyEqual calls items.Any directly, so items must not be null. AnyEqualsSimple returns false
    /// for a null sequence.
    /// </summary>
    extension(IEnumerable<string> items) {
        /// <summary>
        /// 序列中是否有任意一个匹配元素
        /// </summary>
        /// <param name="item">要匹配的元素</param>
        /// <param name="comparison">字符串比较模式</param>
        /// <returns>是否存在匹配的元素</returns>
        public bool AnyEqual(string item, StringComparison comparison) => items.Any(a => a.Equals(item, comparison));

        /// <summary>
        /// 序列中是否有任意一个匹配元素，不区分大小写
        /// </summary>
        /// <param name="item">要匹配的元素</param>
        /// <returns>是否存在匹配的元素</returns>
        public bool AnyEqualsSimple(string item) => items?.Any(a => a.EqualsSimple(item)) ?? false;
    }
    /// <summary>
    /// NotNullWhen(true) tells the compiler that items is non-null after AnySimple returns true.
    /// Callers can then use items without a further null check.
    /// </summary>
    extension<T>([NotNullWhen(true)] IEnumerable<T>? items) {
        /// <summary>
        /// 是否包含任意一项数据
        /// </summary>
        public bool AnySimple() => items != null && items.Any();

        /// <summary>
        /// 是否包含任意一项数据并符合指定条件
        /// </summary>
        /// <param name="predicate">谓词函数</param>
        public bool AnySimple(Func<T, bool> predicate) => items != null && items.Any(predicate);

        /// <summary>
        /// 序列如果为null时替换为空序列
        /// </summary>
        public IEnumerable<T> NullToEmpty() => items ?? [];
    }
}
