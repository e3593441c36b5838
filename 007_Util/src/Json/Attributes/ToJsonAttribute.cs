/*
 * Holds init-only flags that mark a class or property to be left out of JSON output: always,
 * through a named condition method, when a collection is empty, or when a string is empty but not
 * null. Values are fixed once the instance is built, and IsEmpty folds them into a single test.
 */
using System;
using Util.Extensions;

namespace Util.Json.Attributes
{
    /// <summary>
    /// 属性序列化成Json规则
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Property)]
    public class ToJsonAttribute : Attribute
    {
        /// <summary>
        /// 序列化成Json条件方法名
        /// 委托类型：<see cref="ConvertToJsonString.PropertyCondition"/>
        /// 方法参数：<see cref="DataProperty"/>；Json字符串；<see cref="ToJsonAction"/>
        /// </summary>
        public const string CONDITIONAL_METHOD = "ShouldSerializeProperty";
        /// <summary>
        /// Readonly and assigned only through the init accessors, so they cannot change after
        /// initialization.
        /// </summary>
        private readonly bool _ignore;
        private readonly bool _ignoreConditional;
        private readonly string _ignoreConditionalMethodName;
        private readonly bool _ignoreEmptyCollection;
        private readonly bool _ignoreEmptyNotNullString;

        /// <summary>
        /// 初始化 <see cref="ToJsonAttribute"/> 类型的新实例
        /// </summary>
        public ToJsonAttribute() {
        }

        /// <summary>
        /// 是否始终忽略属性
        /// </summary>
        public bool Ignore {
            get => _ignore;
            init => _ignore = value;
        }

        /// <summary>
        /// 是否有条件忽略属性
        /// </summary>
        public bool IgnoreConditional {
            get => _ignoreConditional;
            init => _ignoreConditional = value;
        }

        /// <summary>
        /// 忽略条件方法名
        /// </summary>
        public string IgnoreConditionalMethodName {
            get => _ignoreConditionalMethodName;
            init => _ignoreConditionalMethodName = value;
        }

        /// <summary>
        /// 是否忽略空集合
        /// </summary>
        public bool IgnoreEmptyCollection {
            get => _ignoreEmptyCollection;
            init => _ignoreEmptyCollection = value;
        }

        /// <summary>
        /// 是否忽略空字符串
        /// </summary>
        public bool IgnoreEmptyNotNullString {
            get => _ignoreEmptyNotNullString;
            init => _ignoreEmptyNotNullString = value;
        }

        /// <summary>
        /// 是否没有设置特性
        /// </summary>
        public bool IsEmpty {
            // True only when no flag is set and the method name is null or whitespace; a default
            // instance is therefore true, and any set flag or non-blank name gives false.
            get {
                return !IgnoreEmptyCollection
                       && !IgnoreConditional
                       && !IgnoreEmptyNotNullString
                       && !Ignore
                       && IgnoreConditionalMethodName.IsNullOrWhiteSpace();
            }
        }
    }
}
