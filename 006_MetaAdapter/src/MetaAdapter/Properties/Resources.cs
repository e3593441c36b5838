/*
 * The schema texts that the SIARD writers put into an archive, which no file of the
 * first commit holds. SiardDb and SiardDb20 become header/database.xsd: a schema of the metadata
 * root that admits the elements SiardDatabaseWriter writes. ComposedTableSchema(21) become each
 * table's .xsd: a schema of the table's rows whose appinfo carries the meta table element with its
 * columns list, which SiardTableWriter.WriteMeta fills.
 */
namespace MetaAdapter.Properties;

internal static class Resources
{
    private const string Database = """
        <?xml version="1.0" encoding="utf-8"?>
        <xs:schema xmlns:xs="http://www.w3.org/2001/XMLSchema" targetNamespace="urn:org:cream:ns:data:siard:2.1:ext:tocDir" elementFormDefault="qualified">
          <xs:element name="siardArchive">
            <xs:complexType>
              <xs:sequence>
                <xs:any minOccurs="0" maxOccurs="unbounded" processContents="lax" />
              </xs:sequence>
              <xs:anyAttribute processContents="lax" />
            </xs:complexType>
          </xs:element>
        </xs:schema>
        """;

    internal static string SiardDb => Database;

    internal static string SiardDb20 => Database;

    internal static string ComposedTableSchema => """
        <?xml version="1.0" encoding="utf-8"?>
        <xs:schema xmlns:xs="http://www.w3.org/2001/XMLSchema" xmlns:meta="http://www.bar.admin.ch/xmlns/siard/2/meta.xsd" targetNamespace="http://www.bar.admin.ch/xmlns/siard/2/table.xsd" elementFormDefault="qualified">
          <xs:annotation>
            <xs:appinfo>
              <meta:table name="table">
                <meta:columns />
              </meta:table>
            </xs:appinfo>
          </xs:annotation>
          <xs:element name="table">
            <xs:complexType>
              <xs:sequence>
                <xs:any minOccurs="0" maxOccurs="unbounded" processContents="lax" />
              </xs:sequence>
              <xs:anyAttribute processContents="lax" />
            </xs:complexType>
          </xs:element>
        </xs:schema>
        """;

    internal static string ComposedTableSchema21 => ComposedTableSchema;
}
