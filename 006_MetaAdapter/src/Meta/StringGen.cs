/*
 * Produces random strings for a column. GetValue passes the column's Precision to RandomString, so
 * Column must be assigned first or the call throws.
 */
using Meta.Model;
using System;
using static Util.Helper;

namespace Meta {
    /// <summary>
    /// Generator for simple random string values
    /// </summary>
    [Serializable]
    public class StringGen : DataGenerator {
        TableColumn column;

        public StringGen() {
        }
                
        public override string Name() {
            return "String";
        }
        
        public override object GetValue() {
            // Reads Column.DataType.Precision every time GetValue is called, so a later change to
            // the column affects later values.
            return RandomString(Column.DataType.Precision, false);
        }

        public override TableColumn Column {
            get { return column; }
            set { column = value; }
        }
    }
}
