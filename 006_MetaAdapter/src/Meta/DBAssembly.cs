/*
 * Immutable description of a server-side assembly: name, file, permission text and creation and
 * modification times, set once by the constructor.
 */
using System;

namespace Meta;

public class DBAssembly
{
    private readonly string _permissionDesc;
    
    private readonly DateTime _createDate;
    
    private readonly DateTime _modifyDate;
    
    private readonly string _name;
    
    private readonly string _file;

    /// <summary>
    /// Arguments come as name, file, permission, then the two dates, which differs from the field
    /// order.
    /// </summary>
    public DBAssembly(string pName, string pFile, string pPermission, DateTime pCreate, DateTime pModify)
    {
        this._permissionDesc = pPermission;
        this._createDate = pCreate;
        this._modifyDate = pModify;
        this._name = pName;
        this._file = pFile;
    }

    public string Name => this._name;

    public string File => this._file;

    public string PermissionDesc => this._permissionDesc;

    public DateTime CreateDate => this._createDate;

    public DateTime ModifyDate => this._modifyDate;
}
