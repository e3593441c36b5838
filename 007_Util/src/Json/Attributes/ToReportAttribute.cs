/*
 * Marks a class or property as shown or hidden in a report, optionally tied to a condition, with
 * all three settings still changeable through setters after construction.
 */
using System;

namespace Util.Json.Attributes
{
    /// <summary>
    /// 属性转报表特性
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Property)]
    public class ToReportAttribute : Attribute
    {
        private bool _visible;
        private bool _conditional;
        private string _conditionalMethodName;

        /// <summary>
        /// 初始化属性转报表特性
        /// </summary>
        public ToReportAttribute(bool visible = true, bool conditional = false)
        {
            _visible = visible;
            _conditional = conditional;
        }

        /// <summary>
        /// 初始化属性转报表特性
        /// </summary>
        public ToReportAttribute(bool visible, string conditionalMethodName) : this(visible, false)
        {
            // Chaining to the first constructor leaves Conditional false, so passing a method name
            // stores only the name and does not set that flag.
            ConditionalMethodName = conditionalMethodName;
        }

        /// <summary>
        /// 是否可见
        /// </summary>
        public bool Visible {
            get => _visible;
            set => _visible = value;
        }

        /// <summary>
        /// 是否有条件返回
        /// </summary>
        public bool Conditional {
            get => _conditional;
            set => _conditional = value;
        }

        /// <summary>
        /// 条件方法名
        /// </summary>
        public string ConditionalMethodName {
            get => _conditionalMethodName;
            set => _conditionalMethodName = value;
        }
    }
}
