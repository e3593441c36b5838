/*
 * Generates random Adjective_Noun names for identifiers and splices replacement text into a script
 * by position. RenameName reads a qualified name node, renames only its object part through
 * RenamePart, and puts the schema qualifier back in front. RenamePart copies a leading '#' or '@'
 * from the source text. GetRenamed draws random pairs until one is missing from the caller's set,
 * then records it there, so the same set must be passed to every call in a run to keep names
 * distinct. Apply takes text/range pairs and rewrites the original string from its end backwards
 * so that earlier ranges stay valid.
 */
using Parser.Base;
using Parser.Base.Interfaces;
using System.Collections.Immutable;

namespace Parser.TSQL.SqlServer.Transformation
{ 
    /// <summary>
    /// Has no mutable state of its own; the only state shared between calls is the HashSet the
    /// caller passes in, which GetRenamed both reads and adds to.
    /// </summary>
    public static class SqlRefactoring
    {
        /// <summary>
        /// Second half of every generated name. An index is drawn at random, so a word listed more
        /// than once is drawn that many times as often.
        /// </summary>
        private static readonly string[] Nouns =
[
    "Account", "Address", "Attribute", "Basket", "Blueprint", "Boundary", "Bridge", "Branch", "Broker",
    "Cache", "Certificate", "Channel", "Checkpoint", "Client", "Cluster", "Code", "Column", "Compiler",
    "Complexity", "Component", "Configuration", "Connection", "Constraint", "Component", "Container",
    "Context", "Contract", "Controller", "Coverage", "Dashboard", "Data", "Database", "Dataset",
    "Debugger", "Decision", "Default", "Delta", "Dependency", "Deployment", "Dispatcher", "Document",
    "Domain", "Driver", "Element", "Employee", "Endpoint", "Entity", "Environment", "Enterprise",
    "Event", "Execution", "Export", "Expression", "Failover", "Feature", "Field", "Fixture", "Framework",
    "Gateway", "Group", "Handler", "Handshake", "Header", "Heap", "History", "Host", "Hub", "Identifier",
    "Import", "Index", "Indicator", "Interface", "Invoice", "Item", "Iteration", "Join", "Journal",
    "Kernel", "Key", "Key", "Label", "Layer", "Library", "Link", "List", "Listener", "Literal", "Load",
    "Log", "Logger", "Macro", "Manager", "Mapping", "Marker", "Matrix", "Message", "Metadata", "Method",
    "Model", "Module", "Monitor", "Mutex", "Namespace", "Neuron", "Node", "Object", "Observer", "Operation",
    "Option", "Order", "Organization", "Output", "Packet", "Parameter", "Parameter", "Parser", "Partition",
    "Path", "Pattern", "Payload", "Performance", "Pixel", "Plugin", "Policy", "Port", "Process", "Producer",
    "Profile", "Project", "Protocol", "Provider", "Query", "Queue", "Record", "Reference", "Registry",
    "Relation", "Relation", "Repository", "Request", "Resource", "Response", "Restriction", "Result", "Router",
    "Routine", "Runtime", "Schema", "Scheduler", "Script", "Sector", "Segment", "Server", "Service", "Session",
    "Session", "Setting", "Signal", "Snapshot", "Socket", "Source", "Span", "Store", "Strategy", "Stream", "Structure",
    "Structure", "Subsystem", "Switch", "Table", "Task", "Template", "Terminal", "Thread", "Token", "Tracker",
    "Transaction", "Transformation", "Trigger", "Trigger", "Unit", "User", "Validator", "Variable", "Vector", "Version",
    "View", "Visualizer", "Window", "Workflow", "Workspace", "Worker", "Wrapper", "Writer", "Yield", "Zone", "Zone",
    "Account", "Address", "Appearance", "Appearance", "Asset", "Atmosphere", "Attachment", "Attention", "Atrium", "Attack",
    "Attribute", "Banner", "Barrier", "Basement", "Beacon", "Bench", "Block", "Board", "Border", "Branch",
    "Bridge", "Buffer", "Bundle", "Campus", "Capsule", "Carriage", "Cellar", "Chamber", "Channel", "Chapel",
    "Charter", "Circuit", "Clubhouse", "Coastline", "Compass", "Complex", "Compound", "Cottage", "Crate", "Crater",
    "Crystal", "Culture", "Current", "Custodian", "Deck", "Dial", "District", "Division", "Dock", "Domain",
    "Drawer", "Echo", "Eclipse", "Edifice", "Elevator", "Emblem", "Empire", "Energy", "Enigma", "Estate",
    "Exhibit", "Facility", "Fragment", "Frequency", "Galaxy", "Gallery", "Garden", "Gateway", "Gears", "Gemstone",
    "Genesis", "Glyph", "Grid", "Harbor", "Hemisphere", "Hinge", "Horizon", "Horoscope", "Hub", "Hull",
    "Hybrid", "Hyper", "Illusion", "Impulse", "Index", "Interface", "Island", "Jewel", "Journal", "Junction",
    "Keystone", "Kingdom", "Ladder", "Lantern", "Latitude", "Layer", "Lever", "Ligature", "Lobby", "Locket",
    "Locus", "Logic", "Loom", "Luminary", "Machine", "Magnet", "Manor", "Marina", "Marker", "Matrix",
    "Maze", "Meadow", "Meridian", "Millennium", "Mineral", "Mirage", "Module", "Monument", "Mosque", "Municipality",
    "Mystery", "Nebula", "Nexus", "Node", "Nucleus", "Obelisk", "Occupancy", "Odyssey", "Offshore", "Oracle",
    "Orbit", "Orchard", "Outpost", "Palette", "Panorama", "Parallel", "Passage", "Pavilion", "Pedestal", "Phenomenon",
    "Pinnacle", "Pioneer", "Plateau", "Platform", "Portal", "Prism", "Projector", "Province", "Pulse", "Quarry",
    "Quest", "Quorum", "Radius", "Rampart", "Relay", "Reserve", "Residence", "Reverie", "Ridge", "Rift",
    "Router", "Sanctuary", "Scepter", "Sector", "Senate", "Sentinel", "Serenity", "Servant", "Setting", "Silhouette",
    "Simulator", "Socket", "Solstice", "Spectrum", "Sphere", "Sprout", "Station", "Strait", "Structure", "Studio",
    "Sublime", "Summit", "Surface", "Symphony", "System", "Tempest", "Terminus", "Terrace", "Temple", "Theater",
    "Threshold", "Throne", "Tide", "Trajectory", "Transit", "Treasury", "Tributary", "Vault", "Velocity", "Vertex",
    "Vessel", "Vista", "Volcano", "Voyage", "Wardrobe", "Waterfall", "Wave", "Wellspring", "Whisper", "Window",
    "Wing", "Workshop", "Wormhole", "Zenith", "Zone", "Account", "Address", "Anchor", "Apex", "Armor",
    "Arrow", "Array", "Artifact", "Asset", "Atom", "Atrium", "Axis", "Badge", "Bank", "Bastion",
    "Beacon", "Bee", "Bell", "Bladder", "Shield", "Spear", "Sword", "Banner", "Bin", "Block",
    "Board", "Book", "Boundary", "cap", "Index", "Warning", "Brick", "Bridge", "Gate", "Brush",
    "Buffer", "Cabinet", "Cache", "Calendar", "Camera", "Canvas", "Card", "Carpet", "Cart", "Shelf",
    "Cell", "Certificate", "Chain", "Chart", "Chest", "Child", "Circle", "Circuit", "Class", "Closet",
    "Cloud", "Clown", "Code", "Coin", "Column", "Crane", "Console", "Container", "Cord", "Core",
    "Corridor", "Counter", "Country", "Coupon", "Cover", "Crowd", "Desk", "Date", "Queue", "Deck",
    "Desk", "Disk", "Display", "Door", "Driver", "Drum", "Event", "Exit", "Envelope", "Field",
    "File", "Filter", "Flag", "Drawer", "Font", "Form", "Frame", "Garden", "Gift", "Glass",
    "Grade", "Grid", "Group", "Guard", "Gun", "Hammer", "Handle", "Hanger", "Head", "Heart",
    "Helmet", "History", "Hook", "Horse", "Host", "House", "Icon", "Index", "Infant", "Ink",
    "Input", "Insect", "Interface", "Island", "Item", "Journal", "Key", "Keyboard", "King", "Ladder",
    "Lamp", "Lane", "Laptop", "Layer", "Leaf", "Lens", "Letter", "Level", "Library", "Lift",
    "Line", "List", "Load", "Log", "Lot", "Machine", "Magnet", "Mail", "Manager", "Map",
    "March", "Mark", "Market", "Mask", "Master", "Match", "Memory", "Menu", "Message", "Mirror",
    "Model", "Module", "Monitor", "Month", "Mouse", "Mug", "Nail", "Nest", "Net", "North", "Note",
    "Number", "Object", "Oil", "Option", "Orbit", "Order", "Output", "Pack", "Page", "Paper", "Parent",
    "Party", "Pass", "Path", "Pencil", "Phone", "Pilot", "Pin", "Pipe", "Pixel", "Plane", "Plate",
    "Plug", "Plum", "Point", "Pole", "Police", "Polish", "Port", "Post", "Pot", "Press", "Print",
    "Prism", "Profile", "Project", "Quarter", "Queen", "Radar", "Rail", "Rain", "Range", "Recipe",
    "Record", "Region", "Relay", "Remote", "Report", "Ring", "Road", "Rock", "Room", "Rope",
    "Route", "Rule", "Safe", "Sample", "Savings", "Scale", "Scene", "School", "Screen", "Script",
    "Seat", "Server", "Sheet", "Shop", "Sign", "Signal", "Silver", "Site", "Size", "Skin",
    "Sky", "Soap", "Socket", "Sound", "Space", "Spring", "Stage", "Stamp", "Star", "State",
    "Steel", "Stick", "Stock", "Stone", "Store", "Story", "Street", "String", "Structure", "Studio",
    "Style", "System", "Table", "Tag", "Task", "Temple", "Term", "Test", "Text", "Theme",
    "Thread", "Ticket", "Title", "Tool", "Town", "Track", "Trade", "Tree", "Trial", "Truck",
    "Trust", "Type", "Unit", "Valve", "Vector", "Vehicle", "Version", "View", "Voice", "Volume",
    "Wall", "Watch", "Water", "Wave", "Web", "Wheel", "Window", "Wing", "Wire", "Work", "Zone"
];
        /// <summary>
        /// First half of every generated name; GetRenamed joins one of these to a noun with an
        /// underscore, e.g. "Rapid" and "Node" give "Rapid_Node".
        /// </summary>
        private static readonly string[] Adjectives =
[
    "Absolute", "Academic", "Active", "Adaptive", "Advanced", "Aggressive", "Aligned",
    "Analogous", "Analog", "Anonymous", "Ancient", "Applied", "Approximate", "Arbitrary",
    "Auxiliary", "Atomic", "Authorized", "Automated", "Automatic", "Available", "Axial", "Balanced",
    "Base", "Basic", "Binary", "Biological", "Biometric", "Bold", "Bounded", "Brilliant",
    "Capable", "Center", "Central", "Centralized", "Certified", "Chemical", "Circular", "Clean",
    "Cognitive", "Coherent", "Cold", "Collective", "Commercial", "Common", "Compact", "Compatible",
    "Complete", "Complex", "Composite", "Compressed", "Computational", "Concurrent", "Conditional",
    "Confidential", "Conscious", "Consistent", "Constant", "Constructive", "Contextual",
    "Continuous", "Controlled", "Crucial", "Critical", "Custom", "Cyclical", "Dark", "Data",
    "Decentralized", "Default", "Defensive", "Definitive", "Defined", "Deterministic", "Diagonal",
    "Digital", "Direct", "Dynamic", "Eccentric", "Effective", "Efficient", "Eighteen", "Electronic",
    "Encrypted", "Encoded", "Endless", "Enhanced", "Essential", "Estimated", "Evolutionary",
    "Exact", "Extended", "External", "Extreme", "Fast", "Federal", "Final", "Financial", "Fine",
    "Fixed", "Flexible", "Focal", "Formal", "Functional", "Fundamental", "General", "Generic",
    "Global", "Golden", "Good", "Graphical", "Great", "Green", "Heavy", "Hidden", "High",
    "Historical", "Hybrid", "Ideal", "Immediate", "Improved", "Independent", "Industrial",
    "Infinite", "Informational", "Inherited", "Initial", "Innovative", "Input", "Integrated",
    "Intelligent", "Interdependent", "Interior", "Internal", "Inverse", "Investigative", "Invisible",
    "Iterative", "Joint", "Junction", "Keen", "Known", "Large", "Latent", "Lateral", "Legacy",
    "Legal", "Linear", "Linked", "Local", "Logical", "Low", "Main", "Major", "Managed", "Massive",
    "Matching", "Maximum", "Mechanical", "Medium", "Missing", "Minimal", "Mobile", "Modular",
    "Multi", "Natural", "Network", "Neutral", "Normal", "Nuclear", "Numerical", "Objective",
    "Offline", "Online", "Open", "Operational", "Optical", "Optimal", "Optimized", "Optional",
    "Organic", "Outer", "Output", "Paramount", "Partial", "Patterned", "Peak", "Permanent",
    "Physical", "Pivotal", "Platform", "Polite", "Polymorphic", "Positive", "Possible", "Primary",
    "Prime", "Private", "Probabilistic", "Procedural", "Productive", "Profound", "Programmatic",
    "Protected", "Provisional", "Public", "Pure", "Quantum", "Random", "Rapid", "Rational",
    "Raw", "Reactive", "Real", "Recursive", "Redundant", "Regional", "Regulated", "Related",
    "Relational", "Reliable", "Remote", "Renewed", "Resilient", "Rigid", "Robust", "Round",
    "Safe", "Scalable", "Secondary", "Secure", "Semantic", "Serial", "Sequential", "Shared",
    "Significant", "Silent", "Simple", "Simultaneous", "Single", "Small", "Smart", "Social",
    "Software", "Solid", "Special", "Specific", "Stable", "Standard", "Static", "Statistical",
    "Stellar", "Straight", "Strategic", "Strong", "Structural", "Structured", "Subordinate",
    "Successful", "Supplemental", "Sustained", "Symbolic", "Synchronous", "Systematic", "Tactical",
    "Technical", "Temporary", "Theoretical", "Thorough", "Total", "Traditional", "Transient",
    "Trusted", "Unified", "Universal", "Unknown", "Useful", "Valid", "Vector", "Virtual",
    "Visible", "Visual", "Wide"
];
        /// <summary>
        /// Builds the new text for a possibly schema-qualified name: only the object identifier
        /// gets a fresh name, and any schema part is kept in front. The set is passed straight
        /// through to GetRenamed, which reads it and adds the new name to it.
        /// </summary>
        private static string RenameName(string source, INameNode node, HashSet<string> set)
        {
            // A direct cast, so any other INameNode implementation throws InvalidCastException
            // here instead of returning null.
            var identifier = (FullyQualifiedNameNode)node;
            
            // The prefix check reads the object part's own text range in source, so the schema
            // text never decides whether '#' or '@' is kept.
            var name = RenamePart(source, identifier.ObjectIdentifier, set);

            // Without a schema the bare renamed identifier is the whole result, for example
            // "#Rapid_Node".
            if (!identifier.HasSchema())
            {
                return name;
            }

            // The schema text comes from GetSchemaName4 unchanged; if it returns "sales", the
            // result is "sales.Rapid_Node".
            return identifier.GetSchemaName4() + "." + name;
        }
        /// <summary>
        /// Returns the random name with the identifier's leading '#' or '@' copied over, so a temp
        /// table stays a temp table and a variable stays a variable after renaming.
        /// </summary>
        private static string RenamePart(string source, INameNode node, HashSet<string> set)
        {
            // Slices the node's text from source. The end index is exclusive, so exactly Length
            // characters are taken. A range that runs past the end of source throws
            // ArgumentOutOfRangeException.
            var name = source[node.TextRange.Offset..(node.TextRange.Offset + node.TextRange.Length)];
            // Only the first character is copied as the prefix. For example "@total" becomes "@" +
            // "Rapid_Node" = "@Rapid_Node", while "Orders" gets no prefix and becomes
            // "Rapid_Node".
            return (name.StartsWith('#') || name.StartsWith('@') ? $"{name[0]}" : string.Empty) + GetRenamed(set);
        }
        /// <summary>
        /// Returns a name that was not in set when the call began and adds it to set before
        /// returning. Two calls with the same set therefore never return the same name.
        /// </summary>
        private static string GetRenamed(HashSet<string> set)
        {
            // A new Random is created on each call, so no generator state is carried from one
            // rename to the next.
            var rand = new Random();
            string noun;
            string result;
            do
            {
                // The adjective and noun are drawn independently, so any adjective can pair with
                // any noun.
                var adj = Adjectives[rand.Next(Adjectives.Length)];
                noun = Nouns[rand.Next(Nouns.Length)];

                result = adj + "_" + noun;
            } while (set.Contains(result));
            // Recording the name here is what keeps later calls from handing out the same name
            // again.
            set.Add(result);

            return result;
        }
        /// <summary>
        /// Each pair gives the text to insert and the range of original it replaces. Offsets are
        /// read against the unmodified original, not against the partly rewritten text.
        /// </summary>
        public static string Apply(string original, IEnumerable<(string whatReplace, TextRange where)> replacements)
        {
            // The highest offset is applied first. Replacements starting at the same offset are
            // all kept, the longer range first, so a later insertion at that offset is not removed.
            var sorted = replacements.OrderByDescending(r => r, new OffsetComparer()).ThenByDescending(r => r.where.Length).ToList();

            // The builder starts as a copy of original, and every Remove and Insert below works on
            // it in place.
            var result = new System.Text.StringBuilder(original);

            // Going from back to front means a change never shifts the start of a range that is
            // still to be applied. For "SELECT a, b" with ("xx", 7..8) and ("yyy", 10..11), offset
            // 10 is done first, giving "SELECT a, yyy", then offset 7, giving "SELECT xx, yyy". In
            // ascending order the second range would be one character off.
            foreach (var (whatReplace, where) in sorted)
            {
                int start = where.Offset;
                int length = where.Length;

                // Remove throws ArgumentOutOfRangeException if the range runs past the current
                // text. A zero Length removes nothing, so the step becomes a pure insertion.
                result.Remove(start, length);
                // Inserting at the same start puts the new text exactly where the removed span
                // began, whatever its length.
                result.Insert(start, whatReplace);
            }

            return result.ToString();
        }

        /// <summary>
        /// Orders replacements for Apply by where they start in the text; replacement text and
        /// range length play no part in the order.
        /// </summary>
        private sealed class OffsetComparer : IComparer<(string whatReplace, TextRange where)>
        {
            public int Compare((string whatReplace, TextRange where) a, (string whatReplace, TextRange where) b)
            {
                // Returns negative, zero or positive as a starts before, at, or after b.
                return a.where.Offset.CompareTo(b.where.Offset);
            }
        }
    }
}
