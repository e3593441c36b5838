/*
 * Stores a synonym's name, the name it stands for, its dates and its DDL. All of these are fixed
 * at construction and read-only afterwards.
 */
using System;

namespace Meta.Model;

public class Synonym
{
    public Synonym(string pName, string pSchema, string pBaseName, DateTime pCreate, DateTime pModify, string Ddl)
    {
        // QualifiedName takes the schema first and the name second, the reverse of this
        // constructor's parameter order.
        _name = new QualifiedName(pSchema, pName);
        _baseName = pBaseName;
        _createDate = pCreate;
        _modifyDate = pModify;
        _ddl = Ddl;
    }

    public string Ddl => _ddl;

    public QualifiedName Name => _name;

    public string BaseName => _baseName;

    public DateTime CreateDate => _createDate;

    public DateTime ModifyDate => _modifyDate;

    #region Private

    private readonly QualifiedName _name;
    private readonly string _baseName;
    private readonly DateTime _createDate;
    private readonly DateTime _modifyDate;
    private readonly string _ddl;

    #endregion
}
