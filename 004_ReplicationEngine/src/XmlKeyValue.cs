/// <summary>
/// Carries one key and one value, stored in XML as two child elements. Both methods take the
/// element names from the same pair of resource strings, so ReadFromXml accepts what WriteXml
/// produces.
/// </summary>
public sealed class XmlKeyValue
{
    private string? _key;
    private string? _value;

    public string? GetKey()
    {
        return _key;
    }

    public void SetKey(string? value)
    {
        _key = value;
    }

    public string? GetValue()
    {
        return _value;
    }

    public void SetValue(string? value)
    {
        _value = value;
    }

    /// <summary>
    /// Determines whether both the key and the value are set.
    /// </summary>
    /// <returns>
    /// <c>true</c> if neither the key nor the value is empty; otherwise, <c>false</c>.
    /// </returns>
    public bool IsComplete()
    {
        return !string.IsNullOrWhiteSpace(GetKey()) && !string.IsNullOrWhiteSpace(GetValue());
    }

    /// <summary>
    /// Creates a new instance of <see cref="XmlKeyValue" /> from the
    /// given <see cref="System.Xml.XmlNode" />.
    /// </summary>
    /// <param name="element">
    /// The element to create the instance from.
    /// </param>
    /// <returns>
    /// A new instance of <see cref="XmlKeyValue" />.
    /// </returns>
    public static XmlKeyValue ReadFromXml(System.Xml.XmlNode element)
    {
        XmlKeyValue xmlKeyValue = new XmlKeyValue();
        foreach (System.Xml.XmlNode childNode in element.ChildNodes)
        {
            string text;
            // Only direct children are examined. Children with other names are skipped, a missing
            // child leaves its field null, and a repeated child overwrites the earlier value, so
            // the last one wins.
            if ((text = childNode.Name) != ResourceStrings.GetString(-1948810072))
            {
                if (text != ResourceStrings.GetString(-1948810078))
                {
                    continue;
                }
                xmlKeyValue.SetValue(childNode.InnerText);
            }
            else
            {
                xmlKeyValue.SetKey(childNode.InnerText);
            }
        }
        return xmlKeyValue;
    }

    /// <summary>
    /// Writes the contents of this instance to the specified <see cref="System.Xml.XmlWriter" />.
    /// </summary>
    /// <param name="writer">
    /// The writer to write the contents to.
    /// </param>
    public void WriteXml(System.Xml.XmlWriter writer)
    {
        // A null key or value is written as an empty element, which ReadFromXml reads back as an
        // empty string rather than null. IsComplete treats both cases, and whitespace-only text,
        // as unset.
        writer.WriteElementString(ResourceStrings.GetString(-1948810072), GetKey());
        writer.WriteElementString(ResourceStrings.GetString(-1948810078), GetValue());
    }
}
