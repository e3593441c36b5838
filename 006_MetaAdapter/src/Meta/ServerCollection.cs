/*
 * Groups Server instances by Name. AddServer sets each server's Meta back-reference to this
 * collection before storing it, and Servers returns the live value view.
 */
using System;
using System.Collections.Generic;

namespace Meta {
    /// <summary>
    /// Metadata  database server
    /// </summary>
    [Serializable]
    public class ServerCollection {
        private readonly IDictionary<string, Server> servers = new Dictionary<string, Server>();

        public ServerCollection() {
        }

        public void AddServer(Server newServer) {
            if (newServer == null) {
                throw new Exception("data reference is null ");
            }
            else if (servers == null) {
                throw new Exception("Meta Server data is null");
            }
            newServer.Meta = this;

            // Dictionary.Add throws when Name is null or is already used by another server.
            servers.Add(newServer.Name, newServer);

        }

        public IEnumerable<Server> Servers {
            get {
               return this.servers.Values;
            }
        }
    }
}
