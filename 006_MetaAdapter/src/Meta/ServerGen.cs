/*
 * A generator placeholder named "Server" that holds a column but cannot produce values: GetValue
 * always throws.
 */
using Meta.Model;
using System;

namespace Meta {

    /// <summary>
    /// Generator phony for the server.  This object instance is used to
    /// run synthesize the fake data generation exercise
    /// </summary>
    [Serializable]
    public class ServerGen : DataGenerator {
        /// <summary>
        /// Stored and returned only through Column; nothing else in the class reads it.
        /// </summary>
        TableColumn column;

        public ServerGen() {
        }
                
        public override string Name() {
            return "Server";
        }
        
        public override object GetValue() {
            throw new Exception("Unavailable");
        }

        public override TableColumn Column {
            get { return column; }
            set { column = value; }
        }
    }
}
