/*
 * Stand-in for Microsoft.XmlDiffPatch (XmlDiff, XmlDiffOptions), which no package registry serves.
 * It holds only what 004_ReplicationEngine's EqComparer calls: an XmlDiff built with options that
 * compares two XML documents and says whether they are equal. The comparison is done here in plain
 * managed code over LINQ to XML: element names, attributes (in any order), text, comments and
 * processing instructions, with child order, namespaces and prefixes ignored when the options say so.
 */
using System.Xml;
using System.Xml.Linq;

namespace Microsoft.XmlDiffPatch;

[Flags]
public enum XmlDiffOptions
{
	None = 0,
	IgnoreChildOrder = 1,
	IgnoreNamespaces = 2,
	IgnorePrefixes = 4,
}

public class XmlDiff
{
	private readonly XmlDiffOptions _options;

	public XmlDiff(XmlDiffOptions options) => _options = options;

	/// <summary>True when both documents hold the same content under the options.</summary>
	public bool Compare(XmlReader sourceReader, XmlReader changedReader)
	{
		var a = XDocument.Load(sourceReader);
		var b = XDocument.Load(changedReader);
		return SameNodes(a.Nodes().ToList(), b.Nodes().ToList());
	}

	private bool Has(XmlDiffOptions option) => (_options & option) == option;

	private bool SameNodes(List<XNode> a, List<XNode> b)
	{
		a = a.Where(n => n is not XDocumentType).ToList();
		b = b.Where(n => n is not XDocumentType).ToList();
		if (a.Count != b.Count)
			return false;
		if (!Has(XmlDiffOptions.IgnoreChildOrder))
			return a.Zip(b).All(p => SameNode(p.First, p.Second));

		// Child order is ignored: every node on one side must pair with its own equal node on the other.
		var unmatched = new List<XNode>(b);
		foreach (var node in a)
		{
			var index = unmatched.FindIndex(other => SameNode(node, other));
			if (index < 0)
				return false;
			unmatched.RemoveAt(index);
		}
		return true;
	}

	private bool SameNode(XNode a, XNode b) => (a, b) switch
	{
		(XElement x, XElement y) => SameElement(x, y),
		(XText x, XText y) => x.Value == y.Value,
		(XComment x, XComment y) => x.Value == y.Value,
		(XProcessingInstruction x, XProcessingInstruction y) => x.Target == y.Target && x.Data == y.Data,
		_ => false
	};

	private bool SameElement(XElement a, XElement b)
	{
		if (!SameName(a.Name, b.Name))
			return false;
		if (!Has(XmlDiffOptions.IgnorePrefixes)
		    && a.GetPrefixOfNamespace(a.Name.Namespace) != b.GetPrefixOfNamespace(b.Name.Namespace))
			return false;

		var attributesA = a.Attributes().Where(at => !at.IsNamespaceDeclaration).ToList();
		var attributesB = b.Attributes().Where(at => !at.IsNamespaceDeclaration).ToList();
		if (attributesA.Count != attributesB.Count)
			return false;
		foreach (var attribute in attributesA)
		{
			if (!attributesB.Any(other => SameName(attribute.Name, other.Name) && attribute.Value == other.Value))
				return false;
		}

		return SameNodes(a.Nodes().ToList(), b.Nodes().ToList());
	}

	private bool SameName(XName a, XName b)
		=> a.LocalName == b.LocalName && (Has(XmlDiffOptions.IgnoreNamespaces) || a.Namespace == b.Namespace);
}
