using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;

[GeneratedCode("PropertyChanged.Fody", "4.1.0.0")]
[DebuggerNonUserCode]
internal static class PropertyChangeArgs
{
    internal static readonly PropertyChangedEventArgs ChangedArgs1 = new PropertyChangedEventArgs(StringResolver.GetString(1332326598));

    internal static readonly PropertyChangedEventArgs ChangedArgs2 = new PropertyChangedEventArgs(StringResolver.GetString(1332326637));

    internal static readonly PropertyChangedEventArgs ChangedArgs3 = new PropertyChangedEventArgs(StringResolver.GetString(1332370733));

    internal static readonly PropertyChangedEventArgs ChangedArgs4 = new PropertyChangedEventArgs(StringResolver.GetString(1332370744));

    internal static readonly PropertyChangedEventArgs ChangedArgs5 = new PropertyChangedEventArgs(StringResolver.GetString(1332326649));

    internal static readonly PropertyChangedEventArgs ChangedArgs6 = new PropertyChangedEventArgs(StringResolver.GetString(1332370886));

    internal static readonly PropertyChangedEventArgs ChangedArgs7 = new PropertyChangedEventArgs(StringResolver.GetString(1332326549));

    internal static readonly PropertyChangedEventArgs ChangedArgs8 = new PropertyChangedEventArgs(StringResolver.GetString(1332370903));

    internal static readonly PropertyChangedEventArgs ChangedArgs9 = new PropertyChangedEventArgs(StringResolver.GetString(1332370912));

    internal static readonly PropertyChangedEventArgs ChangedArgs10 = new PropertyChangedEventArgs(StringResolver.GetString(1332328100));

    internal static readonly PropertyChangedEventArgs ChangedArgs11 = new PropertyChangedEventArgs(StringResolver.GetString(1332370826));

    internal static readonly PropertyChangedEventArgs ChangedArgs12 = new PropertyChangedEventArgs(StringResolver.GetString(1332370862));

    internal static readonly PropertyChangedEventArgs ChangedArgs13 = new PropertyChangedEventArgs(StringResolver.GetString(1332370869));

    internal static readonly PropertyChangedEventArgs ChangedArgs14 = new PropertyChangedEventArgs(StringResolver.GetString(1332355649));

    internal static readonly PropertyChangedEventArgs ChangedArgs15 = new PropertyChangedEventArgs(StringResolver.GetString(1332355690));

    internal static readonly PropertyChangedEventArgs ChangedArgs16 = new PropertyChangedEventArgs(StringResolver.GetString(1332355702));

    internal static readonly PropertyChangedEventArgs ChangedArgs17 = new PropertyChangedEventArgs(StringResolver.GetString(1332355584));
}
